/*
 * Encrypts and decrypts UTF-8 text as Base64 using AES-CBC with a 32-byte key derived by
 * PBKDF2-SHA256 from a password and a salt. CryptWithSalt derives the key once and puts each
 * message's IV in front of its cipher text. BasicSiMonCrypt either passes a given salt through or
 * makes a random 16-byte salt and puts it in front of the IV. SecureStrings turns SecureString
 * values into plain strings for the key derivation.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Cryptography;
using System.Text;

namespace CryptoLib
{
    /// <summary>
    /// A reversible text cipher: Encrypt gives Base64 text that Decrypt turns back.
    /// </summary>
    public interface ICrypt
    {
        string Encrypt(string text);
        string Decrypt(string text);
    }

    /// <summary>
    /// AES with a key derived by PBKDF2 (SHA-256) from a password and a salt. Each message gets a
    /// random IV, stored in front of the cipher text.
    /// </summary>
    public class CryptWithSalt : ICrypt
    {
        /// <summary>
        /// The iteration count is part of the key, so changing it makes earlier outputs
        /// undecryptable.
        /// </summary>
        internal const int KeyIterations = 100000;
        private readonly byte[] _Key;

        /// <summary>
        /// The same salt text always gives the same salt bytes, and so the same key for the same
        /// password.
        /// </summary>
        public CryptWithSalt(SecureString pass, SecureString salt)
            : this(pass, Encoding.UTF8.GetBytes(SecureStrings.ConvertToUnsecureString(salt)))
        {
        }

        internal CryptWithSalt(SecureString pass, byte[] salt)
        {
            _Key = Rfc2898DeriveBytes.Pbkdf2(SecureStrings.ConvertToUnsecureString(pass), salt, KeyIterations, HashAlgorithmName.SHA256, 32);
        }

        public string Encrypt(string text)
        {
            using (Aes aes = Aes.Create())
            {
                aes.Key = _Key;
                byte[] plain = Encoding.UTF8.GetBytes(text);
                // A new Aes instance has a random IV, so encrypting one text twice gives different
                // results. A 5-byte text pads to a 16-byte block, so the output is 32 bytes, or 44
                // Base64 characters.
                byte[] cipher = aes.EncryptCbc(plain, aes.IV);
                byte[] result = new byte[aes.IV.Length + cipher.Length];
                aes.IV.CopyTo(result, 0);
                cipher.CopyTo(result, aes.IV.Length);
                return Convert.ToBase64String(result);
            }
        }

        public string Decrypt(string text)
        {
            byte[] data = Convert.FromBase64String(text);
            using (Aes aes = Aes.Create())
            {
                aes.Key = _Key;
                // A 128-bit block gives 16, so the first 16 bytes are read as the IV and the rest
                // as cipher text.
                int ivLength = aes.BlockSize / 8;
                byte[] plain = aes.DecryptCbc(data.AsSpan(ivLength), data.AsSpan(0, ivLength));
                return Encoding.UTF8.GetString(plain);
            }
        }
    }

    /// <summary>
    /// Encryption with a password only: a random salt per message is stored in front of the IV.
    /// </summary>
    public static class BasicSiMonCrypt
    {
        private const int SaltLength = 16;

        public static string EncryptWithParameters(string text, SecureString password, SecureString salt)
        {
            if (salt != null)
                return new CryptWithSalt(password, salt).Encrypt(text);
            // The output layout is salt, then IV, then cipher text; a 5-byte text gives 48 bytes.
            byte[] randomSalt = RandomNumberGenerator.GetBytes(SaltLength);
            // The inner Base64 is decoded so the salt can be joined to the raw bytes before one
            // final encoding.
            byte[] cipher = Convert.FromBase64String(new CryptWithSalt(password, randomSalt).Encrypt(text));
            byte[] result = new byte[SaltLength + cipher.Length];
            randomSalt.CopyTo(result, 0);
            cipher.CopyTo(result, SaltLength);
            return Convert.ToBase64String(result);
        }

        public static string DecryptWithParameters(string text, SecureString password, SecureString salt)
        {
            // The same salt must be given as for encryption, because such text carries no salt
            // prefix.
            if (salt != null)
                return new CryptWithSalt(password, salt).Decrypt(text);
            byte[] data = Convert.FromBase64String(text);
            byte[] storedSalt = data.AsSpan(0, SaltLength).ToArray();
            // The bytes after the salt are re-encoded because Decrypt expects Base64 text.
            return new CryptWithSalt(password, storedSalt).Decrypt(Convert.ToBase64String(data, SaltLength, data.Length - SaltLength));
        }
    }

    /// <summary>
    /// Salts and PBKDF2 (SHA-256) hashes for user passwords.
    /// </summary>
    public static class SiMonUserCrypt
    {
        public static byte[] GenerateSalt(int length)
        {
            return RandomNumberGenerator.GetBytes(length);
        }

        public static byte[] GenerateHash(byte[] password, byte[] salt, int iterations, int length)
        {
            return Rfc2898DeriveBytes.Pbkdf2(password, salt, iterations, HashAlgorithmName.SHA256, length);
        }
    }

    public static class SecureStrings
    {
        public static SecureString ConvertToSecureString(string value)
        {
            SecureString result = new SecureString();
            foreach (char c in value)
                result.AppendChar(c);
            result.MakeReadOnly();
            return result;
        }

        public static string ConvertToUnsecureString(SecureString value)
        {
            IntPtr ptr = Marshal.SecureStringToGlobalAllocUnicode(value);
            try
            {
                return Marshal.PtrToStringUni(ptr);
            }
            finally
            {
                // The unmanaged copy is zeroed and freed in finally, even if reading it throws.
                Marshal.ZeroFreeGlobalAllocUnicode(ptr);
            }
        }
    }
}
