using System;
using System.Windows.Forms;

namespace CBIOS4NET.RFP
{
	/// <summary>
	/// \~english
	/// Represents keys to decrypt RFP packet
	/// \~russian
	/// Представляет ключи для дешифрующего пакет RFP
	/// </summary>
	public class DecryptKeys
	{
		/// <summary>
		/// Both keys are held by reference, not copied, so a caller that later changes the arrays
		/// changes these keys too.
		/// </summary>
		private Byte[] _RSAUserPublic, _RSADistribPrivate;
		/// <summary>
		/// 
		/// </summary>
		/// <param name="keyRSAUserPublic"></param>
		/// <param name="keyRSADistribPrivate"></param>
		public DecryptKeys(Byte[] keyRSAUserPublic, Byte[] keyRSADistribPrivate)
		{
			// Null is accepted for either key here; use of the keys is left to the code that
			// decrypts the packet.
			_RSAUserPublic = keyRSAUserPublic;
			_RSADistribPrivate = keyRSADistribPrivate;
		}
		/// <summary>
		/// 
		/// </summary>
		public virtual Byte[] RSAUserPublicKey
		{
			get { return _RSAUserPublic; }
			set { _RSAUserPublic = value; }
		}
		/// <summary>
		/// 
		/// </summary>
		public virtual Byte[] RSADistribPrivateKey
		{
			get { return _RSADistribPrivate; }
			set { _RSADistribPrivate = value; }
		}

	}
}
