namespace SiMon_Common.Models;

/// <summary>
/// A framework independent ARGB color for color dialogs.
/// </summary>
public record DialogColor(byte A, byte R, byte G, byte B);
