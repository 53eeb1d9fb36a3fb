using System;
using System.Collections.Generic;

namespace WebSockets.Server.Http
{
	/// <summary>
	/// Content types of the static files of one web root, by file extension.
	/// </summary>
	public class MimeTypes : Dictionary<string, string>
	{
		public MimeTypes(string webRoot) : base(StringComparer.OrdinalIgnoreCase)
		{
			Add(".html", "text/html");
			Add(".htm", "text/html");
			Add(".css", "text/css");
			Add(".js", "application/javascript");
			Add(".json", "application/json");
			Add(".txt", "text/plain");
			Add(".xml", "application/xml");
			Add(".png", "image/png");
			Add(".jpg", "image/jpeg");
			Add(".gif", "image/gif");
			Add(".svg", "image/svg+xml");
			Add(".ico", "image/x-icon");
		}
	}
}
