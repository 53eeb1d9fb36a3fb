namespace SiMon_Common.Enums;

/// <summary>
/// The outcome of a password request.
/// </summary>
public enum PasswordRequestResult
{
    ReturnedPassword,
    Cancelled,
    WrongPassord
}
