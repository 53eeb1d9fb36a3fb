namespace SiMon_Common.ReturnValues;

/// <summary>
/// Describes a failed operation; the exception is null when the failure was detected without one.
/// </summary>
public record ErrorData(string Message, Exception? Exception = null);

/// <summary>
/// Tells, that the docker daemon could not be reached.
/// </summary>
public readonly record struct DaemonOffline;

/// <summary>
/// Tells, that the user cancelled a dialog.
/// </summary>
public readonly record struct Cancelled;

/// <summary>
/// Tells, that the user entered a wrong password.
/// </summary>
public readonly record struct WrongPassword;
