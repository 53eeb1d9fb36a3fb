/*
 * Maps the request path onto a file under the web root and writes it back with a 200 header
 * carrying its content type and length, or a 404 header when no file is found there. The query
 * string is dropped and percent-escapes are decoded first, and a directory serves its index.html.
 * Refuse writes nothing, and Dispose closes the stream.
 */
using System;
using System.IO;
using System.Threading;
using WebSockets.Common;

namespace WebSockets.Server.Http
{
	/// <summary>
	/// Serves one static file from the web root, or 404 when there is none at the path.
	/// </summary>
	public class HttpService : IService
	{
		private readonly Stream _stream;
		private readonly string _path;
		private readonly string _webRoot;
		private readonly IWebSocketLogger _logger;
		private readonly MimeTypes _mimeTypes;

		public string Id { get; } = Guid.NewGuid().ToString();

		public HttpService(Stream stream, string path, string webRoot, IWebSocketLogger logger)
		{
			_stream = stream;
			_path = path;
			// The root is made absolute so that the prefix check in Respond compares two full
			// paths.
			_webRoot = Path.GetFullPath(webRoot);
			_logger = logger;
			_mimeTypes = MimeTypesFactory.GetMimeTypes(webRoot);
		}

		public void Respond()
		{
			// For example, '/docs/a%20b.txt?v=2' becomes 'docs/a b.txt' under the web root. The
			// leading slash is trimmed because Path.Combine would otherwise treat the part as
			// rooted and drop the web root.
			var file = Path.GetFullPath(Path.Combine(_webRoot, Uri.UnescapeDataString(_path.Split('?')[0]).TrimStart('/')));
			if (Directory.Exists(file))
			{
				file = Path.Combine(file, "index.html");
			}

			// A path that resolves outside the root, such as one climbing with '..', gets the same
			// 404 as a missing file.
			if (!file.StartsWith(_webRoot) || !File.Exists(file))
			{
				_logger.Warning("File not found: {0}", file);
				HttpHelper.WriteHttpHeader("HTTP/1.1 404 Not Found\r\nContent-Length: 0\r\nConnection: close", _stream);
				return;
			}

			var content = File.ReadAllBytes(file);
			if (!_mimeTypes.TryGetValue(Path.GetExtension(file), out var contentType))
			{
				contentType = "application/octet-stream";
			}
			HttpHelper.WriteHttpHeader("HTTP/1.1 200 OK\r\nContent-Type: " + contentType + "\r\nContent-Length: " + content.Length + "\r\nConnection: close", _stream);
			_stream.Write(content, 0, content.Length);
		}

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
		}

		public string GetFullServiceInformation()
		{
			return GetServiceInformation();
		}

		public string GetServiceInformation()
		{
			return "http: " + _path;
		}

		public void Dispose()
		{
			_stream.Dispose();
		}
	}
}
