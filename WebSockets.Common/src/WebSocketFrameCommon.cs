namespace WebSockets.Common
{
	public static class WebSocketFrameCommon
	{
		/// <summary>
		/// XORs the payload with the 4 byte mask in place; applied twice it gives the payload back.
		/// </summary>
		public static void ToggleMask(byte[] mask, byte[] payload)
		{
			for (int i = 0; i < payload.Length; i++)
			{
				payload[i] = (byte)(payload[i] ^ mask[i % 4]);
			}
		}
	}
}
