/*
 * Event arguments that carry a caller-supplied list of objects, stored as given.
 */
using System;
using System.Collections.Generic;

namespace WebSockets.Common.Events
{
	public class TextEventArgs : EventArgs
	{
		public List<object> Data {
			get; set;
		}
		
		public TextEventArgs(List<object> data)
		{
			Data = data;
		}
	}
}
