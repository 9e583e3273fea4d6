/*
 * Wraps native license objects, held as raw pointers, in disposable classes, and defines the
 * exception and notification delegate they use. Disposal follows the standard pattern: public
 * Dispose calls Dispose(true), which releases native state, then suppresses finalization. The
 * license class's Notify event keeps a managed delegate chain and calls Subscribe with the
 * instance when the first handler is added.
 */
namespace CBIOS4NET.Protection
{
	using System;
	using System.Runtime.InteropServices;

	[ComVisible(false)]
	public partial class SmarxAc : IDisposable
	{
		// Fields
		private unsafe SmarxRuntime.Protection.ISmarxAc* smarxAc;

		// Methods
		public void StartFromFile(string licensePath)
		{
			// Passes false as the second argument of the two-argument overload.
			this.StartFromFile(licensePath, false);
		}

		public void StartFromString(string license)
		{
			this.StartFromString(license, false);
		}

		protected virtual void Dispose(bool disposing)
		{
			// Native release runs only when disposing is true, which is the path public Dispose
			// takes.
			if (disposing)
			{
				this.ReleaseNative();
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}

	[Serializable, ComVisible(false)]
	public class SmarxLicenseException : Exception, IDisposable
	{
		// Methods
		public SmarxLicenseException(string message)
			: base(message)
		{
		}

		public SmarxLicenseException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		private void ReleaseNative()
		{
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				this.ReleaseNative();
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}

	public delegate void CBIOSNotifyEventHandler(int code);

	[ComVisible(false)]
	public partial class SmarxLicense : IDisposable
	{
		// Events
		public event CBIOSNotifyEventHandler Notify
		{
			add
			{
				// The lock object is static, so adding and removing handlers is serialized across
				// every instance.
				lock (notifyLock)
				{
					// This is checked before combining, so Subscribe runs only when the chain goes
					// from null to non-null.
					bool first = this._notifyHandler == null;
					this._notifyHandler = (CBIOSNotifyEventHandler)Delegate.Combine(this._notifyHandler, value);
					if (first)
					{
						Subscribe(this);
					}
				}
			}
			remove
			{
				lock (notifyLock)
				{
					// Removal only shortens the chain and does not call back into Subscribe.
					this._notifyHandler = (CBIOSNotifyEventHandler)Delegate.Remove(this._notifyHandler, value);
				}
			}
		}

		// Fields
		private static object notifyLock = new object();

		private unsafe SmarxRuntime.Protection.ISmarxLicense* smarxLicense;

		private CBIOSNotifyEventHandler _notifyHandler;

		private IntPtr _delegPtr;

		private unsafe NativeRemover* _remover;

		// Methods
		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				this.ReleaseNative();
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}

}
