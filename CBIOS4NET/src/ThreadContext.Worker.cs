using System;
using System.Runtime.InteropServices;
using System.Threading;

namespace CBIOS4NET
{
	/// <summary>
	/// The worker thread of a ThreadContext: the driver keeps its session state per thread, so
	/// every opened box runs its driver calls on a thread of its own. The handles the first half
	/// keeps (thread, events, lock) are GC handles of .NET objects, so the same code runs on
	/// Windows and under Mono.
	/// </summary>
	partial class ThreadContext
	{
		const uint INFINITE = 0xFFFFFFFF;

		public ThreadContext()
		{
			_cs = Handle(new object());
			_doInvoke1 = Handle(new AutoResetEvent(false));
			_doResonse1 = Handle(new AutoResetEvent(false));
			_startDone = Handle(new AutoResetEvent(false));
			Thread worker = new Thread(() =>
			{
				threadId = native_GetCurrentThreadId();
				threadProc(IntPtr.Zero);
			});
			worker.IsBackground = true;
			_hThread = Handle(worker);
			worker.Start();
			// The worker knows its id once it has signalled the start.
			native_WaitForSingleObject(_startDone, INFINITE);
			native_CloseHandle(_startDone);
			_startDone = IntPtr.Zero;
		}

		/// <summary>True while the worker thread exists (until the context is disposed).</summary>
		public bool IsValid => _hThread != IntPtr.Zero;

		static IntPtr Handle(object o) => GCHandle.ToIntPtr(GCHandle.Alloc(o));
		static object Target(IntPtr h) => GCHandle.FromIntPtr(h).Target;

		static uint native_GetCurrentThreadId() => (uint)Thread.CurrentThread.ManagedThreadId;
		static IntPtr native_GetCurrentThread() => IntPtr.Zero;
		static void native_SetEvent(IntPtr h) => ((EventWaitHandle)Target(h)).Set();
		static void native_EnterCriticalSection(IntPtr h) => Monitor.Enter(Target(h));
		static void native_LeaveCriticalSection(IntPtr h) => Monitor.Exit(Target(h));

		/// <summary>Waits for an event or for the thread to end; 0 when it did.</summary>
		static uint native_WaitForSingleObject(IntPtr h, uint ms)
		{
			object o = Target(h);
			int timeout = ms == INFINITE ? Timeout.Infinite : (int)ms;
			bool done = o is Thread t ? t.Join(timeout) : ((WaitHandle)o).WaitOne(timeout);
			return done ? 0u : 0x102u;
		}

		static void native_CloseHandle(IntPtr h)
		{
			GCHandle gc = GCHandle.FromIntPtr(h);
			(gc.Target as IDisposable)?.Dispose();
			gc.Free();
		}

		static void native_free(IntPtr h) => GCHandle.FromIntPtr(h).Free();
	}
}
