namespace SiMon_Common.Enums;

/// <summary>
/// Defines, whether there is a value, or no value.
/// </summary>
public enum PasswordNumpadResultType
{
    /// <summary>
    /// Initial state before any numpad input has been resolved.
    /// </summary>
    unknown,
    value,
    novalue
}
