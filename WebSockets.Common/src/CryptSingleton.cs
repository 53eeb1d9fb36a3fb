using System;
using System.Security.Cryptography;

namespace WebSockets.Common
{
	/// <summary>
	/// The cipher of one connection: AES-GCM with a key derived from the seed both partners agreed on in the handshake.
	/// An encrypted message is nonce (12 bytes), tag (16 bytes), then the cipher text.
	/// </summary>
	public class CryptSingleton
	{
		private const int NonceSize = 12;
		private const int TagSize = 16;
		private readonly byte[] _key;

		private CryptSingleton(int seed)
		{
			_key = SHA256.HashData(BitConverter.GetBytes(seed));
		}

		public static CryptSingleton getNewParameteredInstance(int seed)
		{
			return new CryptSingleton(seed);
		}

		public byte[] Encrypt(byte[] plain)
		{
			var result = new byte[NonceSize + TagSize + plain.Length];
			var nonce = new Span<byte>(result, 0, NonceSize);
			RandomNumberGenerator.Fill(nonce);
			using (var aes = new AesGcm(_key, TagSize))
			{
				aes.Encrypt(nonce, plain, new Span<byte>(result, NonceSize + TagSize, plain.Length), new Span<byte>(result, NonceSize, TagSize));
			}
			return result;
		}

		public byte[] Decrypt(byte[] encrypted)
		{
			var plain = new byte[encrypted.Length - NonceSize - TagSize];
			using (var aes = new AesGcm(_key, TagSize))
			{
				aes.Decrypt(new ReadOnlySpan<byte>(encrypted, 0, NonceSize), new ReadOnlySpan<byte>(encrypted, NonceSize + TagSize, plain.Length), new ReadOnlySpan<byte>(encrypted, NonceSize, TagSize), plain);
			}
			return plain;
		}
	}
}
