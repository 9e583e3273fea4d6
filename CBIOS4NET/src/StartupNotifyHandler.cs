using System;
using System.Runtime.ConstrainedExecution;
using System.Runtime.ExceptionServices;
using System.Runtime.Remoting.Messaging;

namespace CBIOS4NET
{
	// For internal use only. Starts and shuts down the notification support used by CryptoboxManager class implementations.
    partial class StartupNotifyHandler : CriticalFinalizerObject, IDisposable
    {
		/// <summary>
		/// Deriving from CriticalFinalizerObject makes this finalizer run even in constrained
		/// situations. It shuts notification support down through CleanUp.
		/// </summary>
		~StartupNotifyHandler() 
		{
			Dispose(false);
		}

        #region Disposing 
		[HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
            // Both branches run CleanUp, so notification support is shut down whether disposed
            // explicitly or finalized.
            if (disposing)
            {
                CleanUp();
            }
            else
            {
                CleanUp();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
