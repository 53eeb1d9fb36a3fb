/*
 * Reads an HTTP header block from a stream into a string, using a buffer capped at 16 KB, and
 * writes a response header that ends in a blank line. Reading stops as soon as the text gathered
 * so far ends with a blank line.
 */
using System;
using System.IO;
using System.Text;
using WebSockets.Exceptions;

namespace WebSockets.Common
{
	public class HttpHelper
	{
		public static string ReadHttpHeader(Stream stream)
		{
			const int maxHandshakeLength = 1024 * 16;

			var headerBuffer = new byte[maxHandshakeLength];
			int totalRead = 0;
			int justRead = 0;
			do
			{
				// The buffer is full and still no header terminator has been seen, so the read
				// fails instead of growing the buffer.
				if (totalRead >= maxHandshakeLength)
				{
					throw new EntityTooLargeException("Http header message too large to fit in buffer (16KB)");
				}

				justRead = stream.Read(headerBuffer, totalRead, maxHandshakeLength - totalRead);
				totalRead += justRead;

				string result = Encoding.UTF8.GetString(headerBuffer, 0, totalRead);
				// The whole buffer is decoded again after each read, so a terminator split across
				// two reads is still found.
				if (result.EndsWith("\r\n\r\n") || result.EndsWith("\n\n")) {
					return result;
				}
			} while (justRead > 0);
			// Reached when Read returns 0 before a terminator arrives; callers get an empty
			// string, not an exception.
			return string.Empty;
		}

		public static void WriteHttpHeader(string response, Stream stream)
		{
			// Trimming first means exactly one blank line ends the header, whatever whitespace the
			// caller's text ends with.
			response = response.Trim() + Environment.NewLine + Environment.NewLine;

			var responseBytes = Encoding.UTF8.GetBytes(response);
			stream.Write(responseBytes, 0, responseBytes.Length);
		}
	}
}
