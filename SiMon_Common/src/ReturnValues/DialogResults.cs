using OneOf;
using SiMon_Common.Enums;
using SiMon_Common.Models;

namespace SiMon_Common.ReturnValues;

/// <summary>
/// The text the user entered or selected, or Cancelled.
/// </summary>
public class InputDialogResult : OneOfBase<string, Cancelled>
{
    public InputDialogResult(OneOf<string, Cancelled> input) : base(input) { }
    public static implicit operator InputDialogResult(string value) => new(value);
    public static implicit operator InputDialogResult(Cancelled value) => new(value);
}

/// <summary>
/// The values (paths or choices) the user selected, or Cancelled.
/// </summary>
public class MultipleInputDialogResult : OneOfBase<List<string>, Cancelled>
{
    public MultipleInputDialogResult(OneOf<List<string>, Cancelled> input) : base(input) { }
    public static implicit operator MultipleInputDialogResult(List<string> value) => new(value);
    public static implicit operator MultipleInputDialogResult(Cancelled value) => new(value);
}

/// <summary>
/// The value strings of the selected value/description pairs, or Cancelled.
/// </summary>
public class MultipleInputTupleDialogResult : OneOfBase<List<string>, Cancelled>
{
    public MultipleInputTupleDialogResult(OneOf<List<string>, Cancelled> input) : base(input) { }
    public static implicit operator MultipleInputTupleDialogResult(List<string> value) => new(value);
    public static implicit operator MultipleInputTupleDialogResult(Cancelled value) => new(value);
}

/// <summary>
/// The selected color, or Cancelled.
/// </summary>
public class ColorDialogResult : OneOfBase<DialogColor, Cancelled>
{
    public ColorDialogResult(OneOf<DialogColor, Cancelled> input) : base(input) { }
    public static implicit operator ColorDialogResult(DialogColor value) => new(value);
    public static implicit operator ColorDialogResult(Cancelled value) => new(value);
}

/// <summary>
/// The answer of a yes-no-cancel dialog and whether the user asked not to be asked again.
/// </summary>
public record YesNoCancelMessageResults(YesNoCancelDialogResult Result, bool DontAskMeAgain);

/// <summary>
/// The password the user entered and whether it should be remembered.
/// </summary>
public record PasswordInput(string? Password, bool ShouldRemember);

/// <summary>
/// The entered password, Cancelled, or WrongPassword.
/// </summary>
public class PasswordDialogResult : OneOfBase<PasswordInput, Cancelled, WrongPassword>
{
    public PasswordDialogResult(OneOf<PasswordInput, Cancelled, WrongPassword> input) : base(input) { }
    public static implicit operator PasswordDialogResult(PasswordInput value) => new(value);
    public static implicit operator PasswordDialogResult(Cancelled value) => new(value);
    public static implicit operator PasswordDialogResult(WrongPassword value) => new(value);
}
