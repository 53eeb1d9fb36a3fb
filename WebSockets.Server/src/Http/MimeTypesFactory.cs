/*
 * Caches one MimeTypes object per web root: it is built on the first request and reused after
 * that.
 */
using System.Collections.Generic;

namespace WebSockets.Server.Http
{
	internal class MimeTypesFactory
	{
		private static Dictionary<string, MimeTypes> _mimeTypes = new Dictionary<string, MimeTypes>();
		public static MimeTypes GetMimeTypes(string webRoot)
		{
			// The lock stops callers running at the same time from adding the same root twice,
			// which Add would reject.
			lock (_mimeTypes)
			{
				if (!_mimeTypes.TryGetValue(webRoot, out var v))
				{
					v = new MimeTypes(webRoot);
					_mimeTypes.Add(webRoot, v);
				}
				return v;
			}
		}
	}
}
