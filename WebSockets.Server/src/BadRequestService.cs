/*
 * Every way into this service writes the same 400 header with zero length and Connection: close,
 * then logs the raw request header as a warning. Respond with or without a token and Refuse all do
 * this. CanConnect always returns true, and Dispose closes the stream it was handed.
 */
using System.IO;
using System.Threading;
using WebSockets.Common;

namespace WebSockets.Server
{
	/// <summary>
	/// Answers a request no other service takes with 400 Bad Request.
	/// </summary>
	public class BadRequestService : IService
	{
		private readonly Stream _stream;
		private readonly string _header;
		private readonly IWebSocketLogger _logger;

		public string Id { get; } = System.Guid.NewGuid().ToString();

		public BadRequestService(Stream stream, string header, IWebSocketLogger logger)
		{
			_stream = stream;
			_header = header;
			_logger = logger;
		}

		public void Respond()
		{
			HttpHelper.WriteHttpHeader("HTTP/1.1 400 Bad Request\r\nContent-Length: 0\r\nConnection: close", _stream);
			_logger.Warning("Bad request: {0}", _header);
		}

		/// <summary>
		/// The token is ignored, since the answer is one write with nothing to cancel.
		/// </summary>
		public void Respond(CancellationToken token)
		{
			Respond();
		}

		public bool CanConnect()
		{
			return true;
		}

		public void Refuse()
		{
			Respond();
		}

		public string GetFullServiceInformation()
		{
			return GetServiceInformation();
		}

		public string GetServiceInformation()
		{
			return "bad request, id: " + Id;
		}

		public void Dispose()
		{
			_stream.Dispose();
		}
	}
}
