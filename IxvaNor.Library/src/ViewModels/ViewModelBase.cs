/*
 * Shared base for view models, inheriting property-change notification from ObservableObject and
 * adding nothing of its own.
 */
using CommunityToolkit.Mvvm.ComponentModel;

namespace IxvaNor.Library.ViewModels;

public class ViewModelBase : ObservableObject
{
	public ViewModelBase()
	{
	}
}
