/*
 * Lazily creates one shared provider on first request and reuses it; after ResetInstance, the next
 * GetInstance call builds a fresh one.
 */
using CommunityToolkit.Mvvm.ComponentModel;

namespace IxvaNor.Library.Services
{
	public class HostCacheProvider
	{
		private static HostCacheProvider _Instance;

		public static HostCacheProvider GetInstance()
		{
			if (_Instance == null)
				_Instance = new HostCacheProvider();

			return _Instance;
		}

		private HostCacheProvider()
		{
		}

		public static void ResetInstance()
		{
			_Instance = null;
		}
	}
}
