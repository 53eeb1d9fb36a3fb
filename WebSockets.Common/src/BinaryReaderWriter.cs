/*
 * Reads and writes unsigned integers of 2 or 8 bytes on a stream in either byte order;
 * WebSocketBase uses it for frame lengths, in big-endian order.
 */
using System;
using System.IO;

namespace WebSockets.Common
{
	public class BinaryReaderWriter
	{
		public static byte[] ReadExactly(int length, Stream stream)
		{
			var buffer = new byte[length];
			// Stream.ReadExactly throws EndOfStreamException when the stream ends before length
			// bytes arrive.
			stream.ReadExactly(buffer, 0, length);
			return buffer;
		}

		public static ushort ReadUShort(Stream stream, bool isLittleEndian)
		{
			// Reuses the 8-byte decoder; only 16 bits get filled, so the cast loses nothing.
			return (ushort)ReadULong(ReadExactly(2, stream), isLittleEndian);
		}

		public static ulong ReadULong(Stream stream, bool isLittleEndian)
		{
			return ReadULong(ReadExactly(8, stream), isLittleEndian);
		}

		public static void WriteUShort(ushort value, Stream stream, bool isLittleEndian)
		{
			Write(value, 2, stream, isLittleEndian);
		}

		public static void WriteULong(ulong value, Stream stream, bool isLittleEndian)
		{
			Write(value, 8, stream, isLittleEndian);
		}

		private static ulong ReadULong(byte[] buffer, bool isLittleEndian)
		{
			ulong value = 0;
			for (int i = 0; i < buffer.Length; i++)
			{
				// Builds the value most significant byte first, walking the buffer backwards for
				// little-endian, e.g. bytes 01 02 give 0x0102 big-endian and 0x0201 little-endian.
				value = (value << 8) | buffer[isLittleEndian ? buffer.Length - 1 - i : i];
			}
			return value;
		}

		private static void Write(ulong value, int length, Stream stream, bool isLittleEndian)
		{
			var buffer = new byte[length];
			for (int i = 0; i < length; i++)
			{
				// Byte i takes bits 8i to 8i+7; big-endian stores it from the end, e.g. 0x0102 in
				// two bytes writes 01 02, and bits above length bytes are dropped.
				buffer[isLittleEndian ? i : length - 1 - i] = (byte)(value >> (8 * i));
			}
			stream.Write(buffer, 0, length);
		}
	}
}
