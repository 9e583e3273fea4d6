using System;
using System.Runtime.InteropServices;
using CBIOS4NET.Protection;
using System.IO;

namespace CBIOS4NET
{
  /// <summary>
  ///	Protection Data Object that Cyber Lock uses to execute RSA function
  /// </summary>
  /// <remarks>
  /// In most cases you would like to use <see cref="SignatureData"/> data object instead.
  /// That object uses RSA internally for variety of purpose including but not limited to, 
  /// digital signatures.
  /// </remarks>
  public class DataObjectRsa : DataObjectRsaBase
  {    
    /// <param name="ram">Sets location of data object in one of available <see cref="CBIOS4NET.RAM"/> areas.</param>    
    /// <param name="keyType">Defines type of stored RSA key, public or private.</param>
    /// <param name="keyFormat">
    /// Defines padding scheme to use when calculation of digital key.
    /// See detailed description for <see cref="CBIOS4NET.CBU2RSAKeyMode"/>.
    /// </param>
    public DataObjectRsa(RAM ram, RSAKeyType keyType, CBU2RSAKeyMode keyFormat)
      : base(ram, keyType, keyFormat)
    {
    }

    /// <summary>
    ///		Generates RSA key pair using vendor information (or in some cases not.
    ///		(See <i>CBIOS Programming Guide</i> for the details)).
    /// </summary>
    /// <param name="keyInfo"><see cref="CBIOS4NET.CBU2RSAKeyInfo"/> containing vendor specific information.</param>
    /// <param name="password">Password used for encrypting of generated key.</param>
    /// <returns>DataObject for generated key pair.</returns>
    public CBU2RSAKey Generate(CBU2RSAKeyInfo keyInfo, byte[] password)
    {
      // The password is both attached to the object and passed explicitly to the generator call.
      AttachPassword(password);
      return Call<CBU2RSAKey>(delegate(IntPtr pObj, out Int32 retVal)
        { return TeosIDispatch.GeneratePrivateKey(pObj, keyInfo, password, out retVal); });
    }
    
    ///	<summary>
    ///	Sets RSA key stored in protection memory.
    /// </summary>
    ///	<param name="key">
    /// New value of RSA key.
    /// </param>
    ///	<param name="keyInfo">
    /// Allows to change the type of the key to be stored into 
    /// <see cref="CBIOS4NET.CBDataObject"/>. The 
    /// </param>
    ///	<param name="password">Password used for encryption</param>    
    public void SetKey(CBU2RSAKey key, CBU2RSAKeyInfo keyInfo, byte[] password)
    {
      AttachPassword(password);
      // key.m_Key is copied into unmanaged memory. A null key or key buffer throws here, before
      // anything is allocated.
      byte[] keyData = key.m_Key;
      
				IntPtr pKey = IntPtr.Zero;
      
				try
				{
            // The buffer is sized to the whole key array, and the same length is passed to
            // SetRSAKey.
            pKey = Marshal.AllocHGlobal(keyData.GetLength(0));

            Marshal.Copy(keyData, 0, pKey, keyData.GetLength(0));
					  

          // CheckResult turns a failing return into an error. The finally block still frees the
          // buffer in that case.
          CheckResult(TeosIDispatch.SetRSAKey(m_pITeosIDispatch, pKey, keyData.GetLength(0), keyInfo, password));
						
				}
				finally
				{
					// pKey stays IntPtr.Zero if AllocHGlobal threw, so nothing is freed then.
					if (pKey != IntPtr.Zero)
						Marshal.FreeHGlobal(pKey);
				}
			
    }

    /// <summary>
    /// Deletes key stored in protection device and using it to encrypt/decrypt data file.
    /// </summary>
    /// <param name="keyInfo">
    /// Allows to change the type of the key to be stored into 
    /// <see cref="CBIOS4NET.CBDataObject"/>. The 
    /// </param>
    ///	<param name="password">Password used for encryption</param>    
    public void ClearKey(CBU2RSAKeyInfo keyInfo, byte [] password)
    {
      // The password is attached to the object and also passed to the clear call.
      AttachPassword(password);
      CheckResult(TeosIDispatch.ClearRSAKey(m_pITeosIDispatch, keyInfo, password));
    }

    ///	<summary>
    ///	Signs or "seals" file, in order to assure that
    ///	nobody could change this file. It is either done to
    ///	make it unavailable for read or to prevent the file from being changed.
    /// By choosing correct (<see cref="DataObjectRsa"/>) DataObject and requirements, which must be met, 
    /// you can restrict usage of the files, for example allow file to be read only on particular computer.
    /// </summary>
    /// <param name="fileName">File to sign.</param>
    /// <param name="signatureName">File name for signature file.</param>
    /// <param name="password">Password used for signing.</param>
    /// <remarks>
    /// File sealing described in full details in Cyber Lock eXtreme Developer guide. The
    /// guide also contain list of the requirements that must be met to allow access to
    /// the files.
    /// </remarks>
    public void CalcFileSignature(CBU2RSAKeyMode dwMode, String fileName, String signatureName, byte[] password)
    {
      AttachPassword(password);
      // A failing result is reported through CheckResult rather than as a return value.
      CheckResult(TeosIDispatch.CalcFileSignature(m_pITeosIDispatch, dwMode, fileName, signatureName, password));
    }

    ///	<summary>
    ///	Checks whether file has been "sealed" or "signed"
    ///	with specified parameters. <see cref="CalcFileSignature"/>.
    /// </summary>
    ///	<returns>
    /// 	Returns true if specified file has been signed with given certificate 
    ///	(<seealso cref="CalcFileSignature"/>).
    ///	</returns>
    [return: MarshalAs(UnmanagedType.U1)]
    public bool ValidateFileSignature(CBU2RSAKeyMode dwMode, String fileName, String signatureName, byte[] password)
    {
      AttachPassword(password);
      // Only a zero result counts as valid. Any other code returns false instead of being raised
      // through CheckResult.
      return TeosIDispatch.VerifyFileSignature(m_pITeosIDispatch, dwMode, fileName, signatureName, password) == 0;
    }
  }
}
