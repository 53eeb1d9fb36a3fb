/*
 * Defines a logging interface and an implementation that forwards to an optional external logger
 * object. Warnings and formatted errors always go to System.Diagnostics.Trace first. Information
 * messages and exception errors are passed on only when the wrapped logger exposes the matching
 * sub-logger. Any exception the wrapped logger throws is caught and traced, so logging never
 * propagates a failure to the caller.
 */
using System;

namespace WebSockets.Common
{
	public interface IWebSocketLogger
	{
		void Information(string format, params object[] args);

		void Warning(string format, params object[] args);

		void Error(string format, params object[] args);

		void Error(Exception exception);
    }


    public class WebSocketLogger : IWebSocketLogger
    {
		public SiMon_Logging.clsMainLogger GetLogWrapper()
		{
			return LogWrapper;
		}
		
		private SiMon_Logging.clsMainLogger LogWrapper;


		/// <summary>
		/// With no wrapper, Information and Error(Exception) write nothing, and only the trace
		/// output remains.
		/// </summary>
		public WebSocketLogger() { }
		public WebSocketLogger(SiMon_Logging.clsMainLogger myLogger)
		{
			try
			{
				if (myLogger != null)
				{
					LogWrapper = myLogger;
				}
			}
			catch (Exception)
			{

			}
		}

		public void Information(string format, params object[] args)
		{
			if (LogWrapper?.MyInfoLogger != null)
			{
				try
				{
					LogWrapper.MyInfoLogger.Information(format, args);
				}
				catch (Exception ex)
				{
					System.Diagnostics.Trace.TraceError(ex.ToString());
				}
			}
		}

		public void Warning(string format, params object[] args)
		{
			System.Diagnostics.Trace.TraceWarning(format, args);
			if (LogWrapper?.MyInfoLogger != null)
			{
				try
				{
					// Warnings reach the wrapped logger through its information logger.
					LogWrapper.MyInfoLogger.Information(format, args);
				}
				catch (Exception ex)
				{
					System.Diagnostics.Trace.TraceError(ex.ToString());
				}
			}
		}

		public void Error(string format, params object[] args)
		{
			System.Diagnostics.Trace.TraceError(format, args);
			try
			{
				// The wrapped logger receives only the format string, wrapped as an exception
				// message; args are used only in the trace call above.
				LogWrapper?.LogError(new Exception(format));
			}
			catch (Exception ex)
			{
				System.Diagnostics.Trace.TraceError(ex.ToString());
			}
		}

		public void Error(Exception exception)
		{
			// The check is on the error sub-logger, but the call goes through the wrapper's own
			// LogError.
			if (LogWrapper?.MyErrorLogger != null)
			{
				try
				{
					LogWrapper.LogError(exception);
				}
				catch (Exception ex)
				{
					System.Diagnostics.Trace.TraceError(ex.ToString());
				}
			}
		}
	}
}
