using OneOf.Types;
using SiMon_Common.ReturnValues;

namespace SiMon_Common.Extensions;

/// <summary>
/// Wraps values into the OneOf case types, so they convert to the result unions.
/// </summary>
public static class ReturnValueExtensions
{
    public static Error<ErrorData> AsError(this ErrorData error) => new(error);

    public static Success<T> AsSuccess<T>(this T value) => new(value);
}
