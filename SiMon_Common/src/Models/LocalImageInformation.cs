namespace SiMon_Common.Models;

/// <summary>
/// Whether an image is stored in the local storage of a host network, with the stored row's id
/// and binaries (both empty when it is not stored).
/// </summary>
public record LocalImageInformation(bool IsStoredLocally, long LocalImageID, byte[]? Binary);
