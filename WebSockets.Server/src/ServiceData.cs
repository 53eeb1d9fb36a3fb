/*
 * Pairs a service id with the CancellationTokenSource that controls that service's work. Dispose
 * disposes the source through the usual Dispose(bool) pattern, and a failure there is traced as an
 * error instead of thrown. The setter lets the source be replaced, and a source that has been
 * replaced is not disposed here.
 */
using System;
using System.Diagnostics;
using System.Threading;

namespace WebSockets.Server
{
    public class ServiceData : IDisposable
    {
        public string ServiceId { get; }

        public CancellationTokenSource CancellationTokenSource { get; set; }

        public ServiceData(string serviceId, CancellationTokenSource cancellationTokenSource)
        {
            ServiceId = serviceId;
            CancellationTokenSource = cancellationTokenSource;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            // Dispose(false) does nothing, because only managed state is held and no finalizer is
            // declared.
            if (!disposing)
            {
                return;
            }

            try
            {
                CancellationTokenSource?.Dispose();
            }
            catch (Exception e)
            {
                Trace.TraceError($"Error while trying to dispose the cancellation-token source: {e})");
            }
        }
    }
}
#pragma warning restore CS1591
