using CryptoLib;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Service handling encryption and decryption.
/// </summary>
public interface ICryptoService
{
    /// <summary>
    /// Returns the implementation of the encryption and decryption service.
    /// </summary>
    ICrypt GetImplementation();

    /// <summary>
    /// Decrypts the array of byte values and returns them as string.
    /// </summary>
    /// <param name="data"></param>
    /// <returns></returns>
    string Decrypt(byte[] data);

    /// <summary>
    /// Encrypts the given array of byte values and returns them as string.
    /// </summary>
    /// <param name="data"></param>
    /// <returns></returns>
    string Encrypt(byte[] data);
}
