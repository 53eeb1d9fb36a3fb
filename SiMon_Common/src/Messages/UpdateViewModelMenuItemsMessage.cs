using System.Collections.Generic;

using SiMon_Common.Models;

namespace SiMon_Common.Messages;

//Message is used to inform all viewmodels, if the list of menu item data 
// should be changed. This typically happens , if a certain host workspace has 
// been opened 
// Usually used by the viewmodels
public record UpdateViewModelMenuItemsMessage(List<MenuItemData>? MenuItems);
