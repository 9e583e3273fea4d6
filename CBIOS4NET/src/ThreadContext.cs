/*
 * Runs delegates on one dedicated native worker thread, so that callers on other threads can hand
 * work to it and wait for the result. Invoke takes a critical section, stores the delegate and
 * arguments in shared fields, signals the invoke event, then blocks on the response event. The
 * worker loop runs the delegate, stores its result or exception, and signals back. Disposal sets
 * the end flag, wakes the worker, waits for it to exit, and only then closes the handles and frees
 * the critical section.
 */
using System;
using System.Diagnostics;
using System.Runtime.ConstrainedExecution;
using System.Runtime.ExceptionServices;
using System.Security.Permissions;
namespace CBIOS4NET
{
    partial class ThreadContext : CriticalFinalizerObject, IDisposable
    {
        IntPtr _hThread;
        IntPtr _cs;
        uint threadId;

        /// <summary>
        /// Set by FinalDispose and read by the worker loop on another thread; volatile keeps the
        /// worker from using a cached value.
        /// </summary>
        volatile bool _end;

        Delegate _invokeDeleg;
        object[] _invokeParams;

        volatile Exception _resonseException = null;
        object _resonseResult = null;
        IntPtr _doInvoke1;
        IntPtr _doResonse1;
        IntPtr _startDone;

        ~ThreadContext()
        {
            Dispose(false);
        }

        private void ReleaseOnFinalize()
        {
            if (this != null)
                this.Dispose();
        }

        private void FinalDispose()
        {
            if (_hThread != IntPtr.Zero)
            {
                // The woken worker finds no delegate, signals a response, and leaves at the next
                // _end check; the wait below lets it exit before its handles are closed.
                _end = true;
                native_SetEvent(_doInvoke1);
                native_WaitForSingleObject(_hThread, INFINITE);
                native_CloseHandle(_hThread);
                native_CloseHandle(_doInvoke1);
                native_CloseHandle(_doResonse1);
                _hThread = (IntPtr)0;
                _doInvoke1 = (IntPtr)0;
                _doResonse1 = (IntPtr)0;
            }
            if (_cs != IntPtr.Zero)
            {
                native_free(_cs);
                _cs = (IntPtr)0;
            }
        }


        public uint threadProc(IntPtr param)
        {
            // Tells the creator the worker has started before any Invoke can signal it.
            native_SetEvent(_startDone);
            ThreadProc();
            return 0;
        }

        private void ThreadProc()
        {
            // A zero wait result means the event was signalled; any other result also ends the
            // loop.
            while (!_end && 0 == native_WaitForSingleObject(_doInvoke1, INFINITE))
            {
                try
                {
                    if (null != _invokeDeleg)
                    {
                        _resonseResult = _invokeDeleg.DynamicInvoke(_invokeParams);
                    }
                }
                catch (Exception e)
                {
                    // DynamicInvoke wraps the delegate's exception, so the inner one is stored for
                    // Invoke to rethrow.
                    _resonseException = e.InnerException;
                }
                finally
                {
                    // Signalled in finally so the caller's wait returns even when the delegate
                    // throws.
                    native_SetEvent(_doResonse1);
                }
            }

        }


        public bool InvokeRequired
        {
            get
            {
                bool required = (native_GetCurrentThreadId() == threadId) ? false : true;
                native_GetCurrentThread();
                return required;
            }
        }

        public object Invoke(Delegate deleg, object[] @params)
		{
			Trace.Assert(InvokeRequired);


			// There is only one set of request and response fields, so callers must take turns.
			native_EnterCriticalSection(_cs);

			try
			{
				_resonseException=null;


				_invokeDeleg=deleg;
				_invokeParams=@params;

                native_SetEvent(_doInvoke1);
                native_WaitForSingleObject(_doResonse1, INFINITE);
                Exception e = _resonseException;
                if (null != e)
                    throw e;
                return _resonseResult;
			}finally
			{
				// Cleared so the next caller starts empty and no arguments or results stay
				// referenced.
				_resonseException=null;
				_invokeDeleg=null;
				_invokeParams=null;
				_resonseResult=null;
                native_LeaveCriticalSection(_cs);
			}

		}
		#region IDisposable Members

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(Boolean disposing)
		{

			if(disposing)
			{
				FinalDispose();
			}else
			{
				ReleaseOnFinalize();
			}
		}

		#endregion

		#region IDisposable Members

		/// <summary>
		/// Releases all resources used by the thread context. 
		/// </summary>
		public void Dispose()
		{

			Dispose(true);
			GC.SuppressFinalize(this);

	}

	#endregion


}
}
