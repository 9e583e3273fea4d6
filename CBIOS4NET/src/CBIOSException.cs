using System;
using System.Resources;

namespace CBIOS4NET
{
	/// <summary>
	/// An exception that is thrown when <b>DataProtection SDK</b> detects an error.
	/// </summary>
	public class CBIOSException:Exception,IDisposable 
	{
		/// <summary>
		/// Kept unsigned so native status values are stored exactly as returned.
		/// </summary>
		private UInt32  _errorCode;



		static ResourceManager rm=new ResourceManager("CBIOS4NET.CBIOSErrors", typeof(CBIOSException).Assembly);

		/// <summary>
		/// Constructs a <b>CBIOSException</b>
		/// </summary>
		/// <param name="cbiosErrorCode">A that identifies the cbios error</param>
		/// <param name="innerException">An inner exception</param>
		public CBIOSException(UInt32 cbiosErrorCode, Exception innerException)
            : base(null, innerException)
		{
			this._errorCode=cbiosErrorCode;
		}

		/// <summary>
		/// Constructs a <b>CBIOSException</b>
		/// </summary>
		/// <param name="cbiosErrorCode">A that identifies the cbios error</param>
		public CBIOSException(UInt32 cbiosErrorCode)
		{
			this._errorCode=cbiosErrorCode;
		}



		/// <summary>The message of the error code, from the CBIOSErrors resources.</summary>
		public override string Message => CBIOS4NET.Locale.ErrorMessages.Get(rm, _errorCode);

		/// <summary>
		/// Gets the error code.
		/// </summary>
		public virtual CBIOSErrorCode ErrorCode
		{
			get
			{
				return (CBIOSErrorCode) _errorCode;
			}
		}


		/// <summary>
		/// Zero is success and is returned; any non-zero native status is thrown as a
		/// CBIOSException with that exact code.
		/// </summary>
		internal static UInt32 Verify(UInt32 dwErrCode)
		{
			if(0==dwErrCode)
				return 0;
			// Callers rely on this throw to stop before later native calls run on a failed state.
			throw new CBIOSException(dwErrCode);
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
			// Stops a finalizer from running after an explicit Dispose.
			GC.SuppressFinalize(this);
		}

		#endregion
	}

}
