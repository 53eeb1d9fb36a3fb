using System;

namespace WebSockets.Events
{
	public class TextFrameEventArgs : EventArgs
	{
		public string Text { get; private set; }

		/// <summary>
		/// True when the frame came encrypted with the connection's cipher; Text is then already decrypted.
		/// </summary>
		public bool WasEncrypted { get; private set; }

		public TextFrameEventArgs(string text, bool wasEncrypted)
		{
			Text = text;
			WasEncrypted = wasEncrypted;
		}
	}
}
