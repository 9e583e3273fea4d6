using System;
using System.Runtime.InteropServices;
using CBIOS4NET.Protection;

namespace CBIOS4NET
{
	/// <summary>
	///	Represents 256-bit (32 byte) encryption key (stored in Cyber Lock) 
	///	which protection software uses to encrypt/decrypt its custom data.
	///		<para>
	///	Each type of protection data object controls different functionality. For 
	/// <see cref="DataObjectAesPrivate"/> type you may assign unlimited, numbers of days, date 
	/// execution limitation. This data object may be useful when your 
	///	software includes databases, document files, etc. your clients want to exchange 
	///	over the Internet. Use this data object along with 
	///	<see cref="SignatureData"/> data object to ensure that your data files will be 
	///	uncompromised once transfered via internet networks or 
	///	on portable media storage.
	///	</para>
  ///			<para>
  ///	In most cases you won't need to instantiate this object directly.  Please
  ///	consider using <see cref="CBRequest.AttachDataObject(IDataObject)"/> and
  ///	<see cref="CBRequest.DetachDataObject(DataObjectAesPrivate)"/>.
  ///	See also How to Use Advanced Encryption Standard.
  ///	</para>
  /// </summary>
  /// <remarks>
  ///	Example of local usage of this object:
  ///	<code>
  /// using System;
  ///	using CBIOS4NET;
  ///
  ///	DataObjectAesPrivate mAesPrivate = new CBIOS4NET.DataObjectAesPrivate(CBIOS4NET.RAM.RAM2);
  /// mAesPrivate.SetKey(CBIOS4NET.RijndaelCryptKey.Rijndael256OFB, vendorSecretPasswordBytes);
  ///
  ///	  // call encryption routine
  ///	  mAesPrivate.EncryptData(...);
  ///	</code>
  ///	And example of remote usage (<b>note</b> that you must check presence 
  ///	of hardware protection key before calling attach method):
  /// <code>
  /// using System;
  ///	using CBIOS4NET;
  ///	
  /// CBIOS4NET.CBRequest mReq = new CBRequest();
  ///	if (mReq.HardwareKeyPresent())
  ///	{
  ///	  mReq.Login(CBIOS4NET.RAM.RAM1, CBIOS4NET.BoxLoginInfo.UserLogin);
  ///										
  ///	  CBIOS4NET.DataObjectAesPrivate mAesPrivate = new CBIOS4NET.DataObjectAesPrivate(CBIOS4NET.RAM.RAM2);
  ///		  
  ///	  // note that the write access level required to use attach method.
  ///	  mAesPrivate.SetKey(CBIOS4NET.RijndaelCryptKey.Rijndael256OFB, 
  ///		  vendorSecretPasswordBytes);
  /// 
  ///	  mReq.AttachDataObject(mAesPrivate);
  ///	  
  /// // encrypt our $20.000.000 project plan
  ///	  mReq.EncryptData(...);
  ///	}
  /// </code>
  /// </remarks>
	public class DataObjectAesPrivate : DataObjectAesBase
  {
    ///	<summary>
    ///	Instantiates object of class and sets its destination memory to given RAM parameter.
    /// </summary>
    ///	<param name="ram">Specifies memory area where object will be located. Can be <see cref="CBIOS4NET.RAM.RAM1"/> or <see cref="CBIOS4NET.RAM.RAM2"/></param>
    public DataObjectAesPrivate(RAM ram)
      : base(ram)
    {
    }

    ///	<summary>
    ///	Sets Rijndael 256-bit encryption key which application will use 
    /// to encrypt and decrypt data.
    /// </summary>
    ///	<param name="key">Method of encryption. Currently only <see cref="CBIOS4NET.RijndaelCryptKey.Rijndael256OFB"/> supported.</param>
    ///	<param name="password">Actual key used for encryption. See <see cref="CBIOS4NET.KeyGenerator.Generate256BitRijndael"/> for the functions which can be used for generating 256-bit master keys.</param>
    public void SetKey(RijndaelCryptKey key, byte[] password)
    {
      // The password must be attached before the native call, because the call itself takes only
      // the mode.
      AttachPassword(password);
      Call(delegate(IntPtr pObj, out Int32 retVal)
        {
          // The cast keeps the numeric value, so RijndaelCryptKey members must match
          // CBU2AESKeyMode numbers.
          return TeosIDispatch.SetPrivateKey(pObj, (CBU2AESKeyMode)key, out retVal);
        });
    }
  }

	/// <summary>
	/// Same flow as DataObjectAesPrivate, but the key is set as the session key.
	/// </summary>
	public class DataObjectAesSession : DataObjectAesBase
  {
    public DataObjectAesSession(RAM ram)
      : base(ram)
    {
    }

    public void SetKey(RijndaelCryptKey key, byte[] password)
    {
      // The password must be attached before the native call, which takes only the mode.
      AttachPassword(password);
      Call(delegate(IntPtr pObj, out Int32 retVal)
        {
          return TeosIDispatch.SetSessionKey(pObj, (CBU2AESKeyMode)key, out retVal);
        });
    }
  }
}
