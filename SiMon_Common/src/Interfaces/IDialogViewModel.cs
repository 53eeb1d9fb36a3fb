using System;

namespace SiMon_Common.Interfaces
{
    /// <summary>
    /// Defines a Dialog ViewModel, that returns a value.
    /// </summary>
    public interface IDialogViewModel
    {
        /// <summary>
        /// Event that fires, after the user canceled an input.
        /// </summary>
        event EventHandler InputCancelled;
    }


     /// <summary>
    /// Defines a Dialog ViewModel, that returns a value.
    /// </summary>
    /// <typeparam name="TResult"></typeparam>
    public interface IDialogViewModel<TResult>:IDialogViewModel
    {
        /// <summary>
        /// Event that fires, after the user accepted an input.
        /// </summary>
        /// <remarks>
        /// The event return type is set to EventHandler<TResult>,
        /// so the developer can remember, what type of value is returned after
        /// input acception.
        /// </remarks>
        event EventHandler<TResult> InputAccepted;

    }
}
