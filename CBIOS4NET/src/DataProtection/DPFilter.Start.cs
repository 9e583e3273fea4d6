using System;
using CBIOS4NET;

namespace DataProtection
{
	public unsafe partial class DPFilter
	{
		/// <summary>
		/// Starts the filter in the process: the files it writes to the encrypted file's path are
		/// encrypted with the key (and signed, when a signature file is given).
		/// </summary>
		internal void Start(DPProcess process, UInt32 timeout)
		{
			uint handle;
			fixed (char* file = _encryptedFile, signature = _signatureFile)
			fixed (byte* key = _key.KeyValue)
				DPException.Verify(Module1.SMRX_DP_StartFilteringW(file, (uint)process._process.Id, _createSignature ? 1 : 0, signature, key, &handle, timeout));
			filterHandle = handle;
		}
	}
}
