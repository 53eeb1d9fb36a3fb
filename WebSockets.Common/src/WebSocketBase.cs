using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Timers;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using WebSockets.Events;
using WebSockets.Exceptions;

namespace WebSockets.Common
{
	/// <summary>
	/// What both ends of a connection share (WebSocketClient, WebSocketService): the partner's handshake values, the
	/// connection's cipher, sending text and the frame reading loop with ping/pong, close and the idle timer.
	/// Frames sent with the cipher go as binary frames; text frames are plain.
	/// </summary>
	public abstract class WebSocketBase : IDisposable
	{
		public const string SiMonProtocolVersion = "1";
		private const int MaxMessageLength = 1024 * 1024 * 1024;

		public string WebSocketServiceID;
		public string Network { get; set; }
		public bool IsHost;
		public enumSimonTyp mySimonClientTyp;
		public List<string> Subscriptions { get; } = new List<string>();

		public bool _partnerSplitMessageViable;
		public double _partnerWebsocketVersion;
		public bool _partnerpunchthroughenabled;
		public int _partnerKeySeed;
		public bool _partnerkeyexchangeenabled;
		public List<string> _partnerallowedsourcenetworks = new List<string>();
		public CryptSingleton CryptClient;

		/// <summary>
		/// Milliseconds without a received frame before OnIdleTimer fires; 0 = no idle timer.
		/// </summary>
		public int IdleTimerTimeout { get; set; }
		public Stopwatch IdleStopWatch { get; private set; }
		public event ElapsedEventHandler OnIdleTimer;
		public event EventHandler<TextFrameEventArgs> TextFrame;

		protected Stream _Stream;
		protected string _Header;
		private WebSocketFrameWriter _writer;
		private System.Timers.Timer _idleTimer;
		private readonly object _sendLock = new object();

		public void SendJObjectAfterEncryption(JObject input)
		{
			Send(input.ToString(Formatting.None), false);
		}

		/// <summary>
		/// Sends the text encrypted with the connection's cipher, or as it is when alreadyEncrypted or no key was exchanged.
		/// </summary>
		public virtual void Send(string text, bool alreadyEncrypted)
		{
			var payload = Encoding.UTF8.GetBytes(text);
			lock (_sendLock)
			{
				if (!alreadyEncrypted && CryptClient != null)
				{
					_writer.Write(WebSocketOpCode.BinaryFrame, CryptClient.Encrypt(payload));
				}
				else
				{
					_writer.Write(WebSocketOpCode.TextFrame, payload);
				}
			}
		}

		/// <summary>
		/// Answers the partner's handshake (in _Header): 101 with this side's values, or 403 when refused.
		/// </summary>
		protected void PerformHandshake(Stream stream, bool refuse)
		{
			if (refuse)
			{
				HttpHelper.WriteHttpHeader("HTTP/1.1 403 Forbidden\r\nContent-Length: 0", stream);
				return;
			}

			var key = Regex.Match(_Header, "Sec-WebSocket-Key: (.*)").Groups[1].Value.Trim();
			var accept = Convert.ToBase64String(SHA1.HashData(Encoding.UTF8.GetBytes(key + "258EAFA5-E914-47DA-95CA-C5AB0DC85B11")));
			var response = "HTTP/1.1 101 Switching Protocols\r\nConnection: Upgrade\r\nUpgrade: websocket\r\nSec-WebSocket-Accept: " + accept
				+ "\r\nWebSocketServiceID: " + WebSocketServiceID + "\r\nSplitMessageViable: true\r\nSiMonProtocolVersion: " + SiMonProtocolVersion;
			if (_partnerkeyexchangeenabled)
			{
				response += "\r\nKeyInformation: " + _partnerKeySeed;
			}
			HttpHelper.WriteHttpHeader(response, stream);
		}

		/// <summary>
		/// Reads frames until the partner closes, the connection breaks or the token is cancelled.
		/// </summary>
		protected virtual void OpenBlocking(Stream stream, Socket socket, bool isClient, CancellationToken token)
		{
			_Stream = stream;
			_writer = new WebSocketFrameWriter(stream, isClient);
			IdleStopWatch = Stopwatch.StartNew();
			if (IdleTimerTimeout > 0)
			{
				_idleTimer = new System.Timers.Timer(IdleTimerTimeout) { AutoReset = false };
				_idleTimer.Elapsed += (sender, e) => OnIdleTimer?.Invoke(this, e);
				_idleTimer.Start();
			}
			OnOpened();

			using (token.Register(() => socket.Close()))
			{
				try
				{
					ReadFrames(stream);
				}
				catch (Exception e) when (e is IOException || e is ObjectDisposedException || e is SocketException)
				{
					// connection lost
				}
				finally
				{
					_idleTimer?.Dispose();
				}
			}
		}

		/// <summary>
		/// Called once the connection can send, before the first frame is read.
		/// </summary>
		protected virtual void OnOpened()
		{
		}

		private void ReadFrames(Stream stream)
		{
			var message = new MemoryStream();
			var messageOpCode = WebSocketOpCode.TextFrame;
			while (true)
			{
				var header = BinaryReaderWriter.ReadExactly(2, stream);
				bool isLastFrame = (header[0] & 0x80) != 0;
				var opCode = (WebSocketOpCode)(header[0] & 0x0F);
				ulong length = (ulong)(header[1] & 0x7F);
				if (length == 126)
				{
					length = BinaryReaderWriter.ReadUShort(stream, false);
				}
				else if (length == 127)
				{
					length = BinaryReaderWriter.ReadULong(stream, false);
				}
				if (length + (ulong)message.Length > MaxMessageLength)
				{
					throw new EntityTooLargeException("Websocket message larger than " + MaxMessageLength + " bytes");
				}

				var mask = (header[1] & 0x80) != 0 ? BinaryReaderWriter.ReadExactly(4, stream) : null;
				var payload = BinaryReaderWriter.ReadExactly((int)length, stream);
				if (mask != null)
				{
					WebSocketFrameCommon.ToggleMask(mask, payload);
				}

				IdleStopWatch.Restart();
				_idleTimer?.Stop();
				_idleTimer?.Start();

				switch (opCode)
				{
					case WebSocketOpCode.Ping:
						lock (_sendLock) _writer.Write(WebSocketOpCode.Pong, payload);
						break;
					case WebSocketOpCode.Pong:
						break;
					case WebSocketOpCode.ConnectionClose:
						lock (_sendLock) _writer.Write(WebSocketOpCode.ConnectionClose, payload);
						return;
					default:
						if (opCode != WebSocketOpCode.ContinuationFrame)
						{
							messageOpCode = opCode;
						}
						message.Write(payload, 0, payload.Length);
						if (isLastFrame)
						{
							OnMessage(messageOpCode, message.ToArray());
							message.SetLength(0);
						}
						break;
				}
			}
		}

		private void OnMessage(WebSocketOpCode opCode, byte[] payload)
		{
			bool wasEncrypted = opCode == WebSocketOpCode.BinaryFrame;
			if (wasEncrypted)
			{
				if (CryptClient == null)
				{
					return;
				}
				payload = CryptClient.Decrypt(payload);
			}
			TextFrame?.Invoke(this, new TextFrameEventArgs(Encoding.UTF8.GetString(payload), wasEncrypted));
		}

		public virtual void Dispose()
		{
			_idleTimer?.Dispose();
			_Stream?.Dispose();
		}
	}
}
