/*
 * Wraps an ICrypt implementation so byte arrays can be encrypted or decrypted. Bytes are decoded
 * as ASCII into a string, blank text yields null, and any other text goes to the wrapped
 * implementation.
 */
using CryptoLib;
using SiMon_Common.Interfaces.Services;
using System.Text;

namespace SiMon_Common.Services;

/// <summary>
/// Implementation of cryptography service using the interface from DLL Cryptolib.dll
/// </summary>
public class DefaultCryptoService : ICryptoService
{
    private readonly ICrypt _CryptImplementation;
    private readonly ASCIIEncoding _Encoding;

    public DefaultCryptoService(ICrypt cryptImplementation)
    {
        _CryptImplementation = cryptImplementation;
        _Encoding = new ASCIIEncoding();
    }

    public ICrypt GetImplementation()
    {
        return _CryptImplementation;
    }

    public string Decrypt(byte[] data)
    {
        // ASCIIEncoding turns each byte above 0x7F into '?'. Empty or whitespace-only text returns
        // null without calling the implementation.
        var str = _Encoding.GetString(data);
        if (string.IsNullOrWhiteSpace(str))
            return null;
        return _CryptImplementation.Decrypt(str);
    }

    public string Encrypt(byte[] data)
    {
        // Same ASCII decoding and blank-input rule as Decrypt.
        var str = _Encoding.GetString(data);
        if (string.IsNullOrWhiteSpace(str))
            return null;
        return _CryptImplementation.Encrypt(str);
    }
}
