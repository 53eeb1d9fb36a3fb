/*
 * Dashboard annotation element: a text box whose content is mirrored into the inherited Text
 * property. It has a default size of 2 by 1 grid units and can widen to 4. Typing flows through
 * InputTextBox_TextChanged into Text. Regenerate writes Text back into the box on the UI thread,
 * so the two stay in step in either direction.
 */
using CommunityToolkit.Mvvm.Messaging;
using SiMon_Classes;
using SiMon_Common.Services.Notifications;
using IxvaNor.Controls.WPF.Controls.DashboardElements.Base;
using IxvaNor.Library.Interfaces;
using TextBox = System.Windows.Controls.TextBox;

namespace IxvaNor.Controls.WPF.Controls.DashboardElements;

/// <summary>
/// Interaction logic for AnnotationControl.xaml
/// </summary>
public partial class AnnotationControl : BaseDashboardElement, IAnnotationElement
{
    public AnnotationControl(INotificationManagerService notificationService, IMessenger messenger, bool readOnly = false)
    {
        InitializeComponent();

        NotificationService = notificationService;
        Messenger = messenger;
        ElementWidth = 2;
        MaxElementWidth = 4;
        ElementHeight = 1;
        MaxElementHeight = 1;

        InputTextBox.IsReadOnly = readOnly;
    }

    /// <summary>
    /// Restores a saved element by applying size, position and text from baseData over the defaults
    /// set by the chained constructor. A non-empty text drops the border, as the text-change
    /// handler does.
    /// </summary>
    public AnnotationControl(INotificationManagerService notificationService, IMessenger messenger, IDashboardElementData baseData, bool readOnly = false) : this(notificationService, messenger, readOnly)
    {
        ElementWidth = baseData.ElementWidth;
        ElementHeight = baseData.ElementHeight;
        VerticalPosition = baseData.VerticalPosition;
        HorizontalPosition = baseData.HorizontalPosition;
        Text = baseData.Text;
        if(!Text.IsNullOrEmpty())
            InputTextBox.BorderThickness = new Thickness(0);

    }

    public override void ShowHighlight()
    {
        
    }

    public override void HideHighlight()
    {
        
    }

    protected override void Highlight()
    {
        
    }

    protected override void RemoveHighlight()
    {
        
    }

    /// <summary>
    /// Exceptions from the dispatcher call are not rethrown; they appear as a headerless error
    /// notification with an empty title.
    /// </summary>
    public override async Task Regenerate()
    {
        try
        {
            await Dispatcher.InvokeAsync(() =>
            {
                InputTextBox.Text = Text;
            });
        }
        catch (Exception e)
        {
            NotificationService?.ShowError("", e.Message, TextNotificationArgs.Headerless);
        }
    }

    /// <summary>
    /// Marking mouse moves and double-clicks as handled stops them from bubbling past the text box
    /// to ancestor elements.
    /// </summary>
    private void InputTextBox_MouseMove(object sender, MouseEventArgs e) => e.Handled = true;

    private void InputTextBox_MouseDoubleClick(object sender, MouseButtonEventArgs e) => e.Handled = true;

    private void InputTextBox_TextChanged(object sender, TextChangedEventArgs e)
    {
        if(e.Source is not TextBox inputTextBox)
            return; 

        Text = inputTextBox.Text;

        // The border is 1 pixel while the text is empty and 0 once any text exists.
        if(Text.IsNullOrEmpty())
            InputTextBox.BorderThickness = new Thickness(1);
        else
            InputTextBox.BorderThickness = new Thickness(0);
    }
}
