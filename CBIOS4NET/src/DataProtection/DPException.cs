using System;
using System.Resources;

namespace DataProtection
{
	/// <summary>
	/// An exception that is thrown when <b>DataProtection SDK</b> detects an error.
	/// </summary>
	public class DPException:Exception,IDisposable 
	{
		/// <summary>
		/// Raw code as passed in; ErrorCode casts it to DPErrorCode on each read, so unknown values
		/// still round-trip as plain numbers.
		/// </summary>
		private int _errorCode;



		static ResourceManager rm=new ResourceManager("CBIOS4NET.DPErrors", typeof(DPException).Assembly);

		/// <summary>
		/// Constructs a <b>DPException</b>
		/// </summary>
		/// <param name="dpErrorCode">A that identifies the DataProtection SDK error</param>
		/// <param name="innerException">An inner exception</param>
		public DPException(int dpErrorCode, Exception innerException)
            : base(null, innerException)
		{
			this._errorCode=dpErrorCode;
		}

		/// <summary>
		/// Constructs a <b>DPException</b>
		/// </summary>
		/// <param name="dpErrorCode">A that identifies the DataProtection SDK error</param>
		public DPException(int dpErrorCode)
		{
			this._errorCode=dpErrorCode;
		}

		/// <summary>The message of the error code, from the DPErrors resources.</summary>
		public override string Message => CBIOS4NET.Locale.ErrorMessages.Get(rm, (uint)_errorCode);

		/// <summary>
		/// Gets the error code.
		/// </summary>
		public virtual DPErrorCode ErrorCode
		{			get
			{
				return (DPErrorCode)_errorCode;
			}
		}

		/// <summary>
		/// Turns a native status into an exception: zero means success and is returned, any other
		/// value is thrown as a DPException carrying that code.
		/// </summary>
		internal static UInt32 Verify(UInt32 dwErrCode)
		{
			if(0==dwErrCode)
				return 0;
			// The status is cast to int here, so codes above int.MaxValue become negative in
			// _errorCode.
			throw new DPException((int) dwErrCode);
		}
		#region IDisposable Members

		/// <summary>
		/// Frees managed or unmanaged resources.
		/// </summary>
		/// <param name="disposing">true - frees managed and unmanaged resources; otherwise false. </param>
		protected virtual void  Dispose(Boolean disposing)
		{

			if(disposing)
			{
				this.ReleaseResources();
			}
		}

		private void ReleaseResources()
		{
		}

		#endregion

		#region IDisposable Members

		/// <summary>
		/// Releases all resources used by this exception. 
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			// Keeps the Dispose pattern intact for subclasses that override Dispose(bool).
			GC.SuppressFinalize(this);
		}

		#endregion
	}

}
