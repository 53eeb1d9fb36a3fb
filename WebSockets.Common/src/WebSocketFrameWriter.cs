/*
 * Builds each WebSocket frame in a memory buffer and then writes it to the wrapped stream in one
 * call. The first byte holds the FIN bit and the opcode. The length takes the 7-bit, 16-bit or
 * 64-bit form depending on payload size. In client mode a random 4-byte mask is added and applied
 * to the payload.
 */
using System;
using System.IO;

namespace WebSockets.Common
{
	public class WebSocketFrameWriter
	{
		private readonly Stream _stream;
		private readonly bool _isClient;
		private readonly Random _random;

		public WebSocketFrameWriter(Stream stream, bool isClient)
		{
			_stream = stream;
			_isClient = isClient;
			// The mask generator is seeded from the clock's ticks cast to int.
			_random = new Random((int)DateTime.Now.Ticks);
		}

		public void Write(WebSocketOpCode opCode, byte[] payload, bool isLastFrame)
		{
			using (var stream = new MemoryStream())
			{
				byte finBitSetAsByte = isLastFrame ? (byte)0x80 : (byte)0x00;
				byte byte1 = (byte)(finBitSetAsByte | (byte)opCode);
				stream.WriteByte(byte1);

				byte maskBitSetAsByte = _isClient ? (byte)0x80 : (byte)0x00;
				// Worked sizes: 100 bytes fits in the second byte directly; 300 bytes gives marker
				// 126 followed by a 2-byte length; 70000 bytes gives marker 127 followed by an
				// 8-byte length.
				if (payload.Length < 126)
				{
					byte byte2 = (byte)(maskBitSetAsByte | (byte)payload.Length);
					stream.WriteByte(byte2);
				}
				else if (payload.Length <= UInt16.MaxValue)
				{
					byte byte2 = (byte)(maskBitSetAsByte | 126);
					stream.WriteByte(byte2);

					BinaryReaderWriter.WriteUShort((ushort)payload.Length, stream, false);
				}
				else
				{
					byte byte2 = (byte)(maskBitSetAsByte | 127);
					stream.WriteByte(byte2);

					BinaryReaderWriter.WriteULong((ulong)payload.Length, stream, false);
				}

				if (_isClient)
				{
					var mask = new byte[4];
					_random.NextBytes(mask);
					// The mask key goes right after the length field and before the payload, as
					// the frame layout requires.
					stream.Write(mask, 0, mask.Length);

					WebSocketFrameCommon.ToggleMask(mask, payload);
				}

				stream.Write(payload, 0, payload.Length);

				// Sending the whole frame in one write keeps its header and payload together on
				// the underlying stream.
				var frameBytes = stream.ToArray();
				_stream.Write(frameBytes, 0, frameBytes.Length);
			}
		}

		public void Write(WebSocketOpCode opCode, byte[] payload)
		{
			// Sends the payload as a single complete frame with FIN set.
			Write(opCode, payload, true);
		}

		public void WriteText(string text)
		{
			var payload = System.Text.Encoding.UTF8.GetBytes(text);
			Write(WebSocketOpCode.TextFrame, payload);
		}
	}
}
