/*
 * Key containers plus several DataObject subclasses. CBU2RSAKey copies its arrays on construction
 * and can produce public RSAParameters, while the AES key and the two key-info classes just store
 * what they are given. Most DataObject subclasses fix their DataObjectType in the base call; the
 * abstract bases instead fix the RAM, and for AES also the offset. Each subclass declares delegate
 * types matching its operations for use with _tc.Invoke, in the pattern CryptoDataObject.Run
 * shows. The short Inc and Dec overloads here forward an amount of 1.
 */
using System;
using System.ComponentModel;
using System.Runtime.ExceptionServices;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Windows.Forms;

namespace CBIOS4NET {
	/// <summary>
	/// Bit count and access for an RSA key; the parameterless constructor leaves both fields at
	/// their default values.
	/// </summary>
	public class CBU2RSAKeyInfo {
		// Methods
		public CBU2RSAKeyInfo(UInt32 bits, CBU2KeyAccess access) {
			this.Bits = bits;
			this.Access = access;
		}

		public CBU2RSAKeyInfo() {
		}

		// Properties
		public virtual UInt32 Bits {
			get {
				return this._bits;
			}
			set {
				this._bits = value;
			}
		}

		public virtual CBU2KeyAccess Access {
			get {
				return this._access;
			}
			set {
				this._access = value;
			}
		}

		// Fields
		private UInt32 _bits;
		private CBU2KeyAccess _access;
	}

	public class CBU2RSAKey {
		// Methods
		public CBU2RSAKey(RSAParameters RSAKeys) {
			// Cloning keeps later changes to the caller's arrays from reaching this key; a null
			// Modulus throws here.
			this._modulus = (Byte[])RSAKeys.Modulus.Clone();
			// The test is simply D != null, and a present D is kept. Otherwise the stored exponent
			// is as long as the modulus and zero-filled except for 01 00 01 in its last three
			// bytes, the same bytes GetPublicKey sets as Exponent. For a 128-byte modulus, bytes
			// 125 to 127 hold 01 00 01.
			if ((RSAKeys.D != null ? 1 : 0) != 0) {
				this._exponent = (Byte[])RSAKeys.D.Clone();
			} else {
				int length = RSAKeys.Modulus.Length;
				byte[] array = new byte[length];
				this._exponent = array;
				array[length - 3] = 1;
				array[length - 2] = 0;
				array[length - 1] = 1;
			}
		}

		/// <summary>
		/// Both arrays are cloned here, whereas the Modulus and Exponent setters store the given
		/// array itself.
		/// </summary>
		public CBU2RSAKey(Byte[] modulus, Byte[] exponent) {
			this._modulus = (Byte[])modulus.Clone();
			this._exponent = (Byte[])exponent.Clone();
		}

		public virtual Byte[] Modulus {
			get {
				return this._modulus;
			}
			set {
				this._modulus = value;
			}
		}

		public virtual Byte[] Exponent {
			get {
				return this._exponent;
			}
			set {
				this._exponent = value;
			}
		}

		/// <summary>
		/// The result always carries the exponent 01 00 01, whatever _exponent holds, and a copy of
		/// the modulus, so the caller can change it without touching this key.
		/// </summary>
		public RSAParameters GetPublicKey() {
			RSAParameters parameters = new RSAParameters();
			byte[] exponent = new byte[3];
			exponent[0] = 1;
			exponent[1] = 0;
			exponent[2] = 1;
			parameters.Exponent = exponent;
			parameters.Modulus = (byte[]) this._modulus.Clone();
			return parameters;
		}

		/// <summary>
		/// Same D != null test the constructor uses.
		/// </summary>
		private bool IsPrivateKey(RSAParameters RSAKeys) {
			return ((RSAKeys.D != null ? 1 : 0) != 0);
		}

		// Fields
		private Byte[] _modulus;
		private Byte[] _exponent;
	}

	/// <summary>
	/// Length and access for an AES key, stored without any checks.
	/// </summary>
	public class CBU2AESKeyInfo {
		// Methods
		public CBU2AESKeyInfo(UInt32 length, CBU2KeyAccess access) {
			this.Length = length;
			this.Access = access;
		}

		public CBU2AESKeyInfo() {
		}

		// Properties
		public virtual UInt32 Length {
			get {
				return this._len;
			}
			set {
				this._len = value;
			}
		}

		public virtual CBU2KeyAccess Access {
			get {
				return this._access;
			}
			set {
				this._access = value;
			}
		}

		// Fields
		private UInt32 _len;
		private CBU2KeyAccess _access;
	}

	/// <summary>
	/// Stores the key array as given, without the copy CBU2RSAKey makes, so later changes to the
	/// caller's array show through Key.
	/// </summary>
	public class CBU2AESKey {
		// Methods
		public CBU2AESKey(Byte[] key) {
			this.Key = key;
		}

		public CBU2AESKey() {
		}

		// Properties
		public virtual Byte[] Key {
			get {
				return this._key;
			}
			set {
				this._key = value;
			}
		}

		// Fields
		private Byte[] _key;
	}

	public partial class DataObjectNetLicenceEx : DataObject {
		/// <summary>
		/// Inc and IncByte differ only in taking a String or a Byte[] password.
		/// </summary>
		private delegate void __tc_Unlimited_deleg(Byte[] apw);
		private delegate void __tc_Clear_deleg(Byte[] apw);
		private delegate void __tc_Inc_deleg(Byte counter, String password);
		private delegate void __tc_IncByte_deleg(Byte counter, Byte[] password);
		private delegate void __tc_SetValue_deleg(DONetLicenceExData value, Byte[] apw);
		private delegate DONetLicenceExData __tc_GetValue_deleg(Byte[] apw);


		// Methods
		public DataObjectNetLicenceEx(UInt32 handle, RAM ram, UInt32 offset) : base(handle, ram, DataObjectType.DONetLicenceEx, offset) {
		}

		/// <summary>
		/// Forwards a counter of 1, as a Byte, to the two-argument overload.
		/// </summary>
		public void Inc(Byte[] apw) {
			this.Inc((Byte)1, apw);
		}

		public void Inc(String apw) {
			this.Inc((Byte)1, apw);
		}
	}

	/// <summary>
	/// RAM is fixed at RAM.RAM1, so derived types supply only handle, type and offset.
	/// </summary>
	public abstract class DataObjectRsaBase : DataObject {
		private delegate Byte[] __tc_Encrypt_deleg(CBU2RSAKeyMode dwMode, Byte[] data, Byte[] password);
		private delegate Byte[] __tc_Decrypt_deleg(CBU2RSAKeyMode dwMode, Byte[] data, Byte[] password);


		// Methods
		public DataObjectRsaBase(uint handle, DataObjectType type, uint offset) : base(handle, RAM.RAM1, type, offset) {
		}
	}

	/// <summary>
	/// The constructor fixes RAM.RAM1, so callers pass only handle and offset, as CreateMap does
	/// for DOAes.
	/// </summary>
	public class DataObjectAes : DataObject {
		private delegate void __tc_SetKey_deleg(CBU2AESKey key, CBU2AESKeyInfo keyInfo, Byte[] password);
		private delegate void __tc_ClearKey_deleg(CBU2AESKeyInfo keyInfo, Byte[] password);
		private delegate Byte[] __tc_CryptAes_deleg(CBU2AESKeyMode dwMode, Byte[] IV, Byte[] data, Byte[] password);


		// Methods
		public DataObjectAes(uint handle, uint offset) : base(handle, RAM.RAM1, DataObjectType.DOAes, offset) {
		}
	}

	/// <summary>
	/// Fixes both RAM.RAM1 and offset 0, leaving only handle and type to derived types.
	/// </summary>
	public abstract class DataObjectAesBase : DataObject {
		private delegate Byte[] __tc_CryptAes_deleg(Byte[] data, Byte[] password);


		// Methods
		public DataObjectAesBase(uint handle, DataObjectType type) : base(handle, RAM.RAM1, type, 0) {
		}
	}

	/// <summary>
	/// RAM and offset are chosen by the caller; the delegates cover key set, clear and generate,
	/// encrypt, decrypt, clear, and descriptor get and set.
	/// </summary>
	public class DataObjectRsaEx : DataObject {
		private delegate void __tc_SetKey_deleg(CBU2RSAKey key, CBU2RSAKeyInfo keyInfo, Byte[] password);
		private delegate void __tc_ClearKey_deleg(CBU2RSAKeyInfo keyInfo, Byte[] password);
		private delegate CBU2RSAKey __tc_Generate_deleg(CBU2RSAKeyInfo keyInfo, Byte[] password);
		private delegate Byte[] __tc_Encrypt_deleg(Byte[] data, Byte[] password);
		private delegate Byte[] __tc_Decrypt_deleg(Byte[] data, Byte[] password);
		private delegate void __tc_Clear_deleg(Byte[] password);
		private delegate RsaExDescriptor __tc_GetDescriptor_deleg(Byte[] password);
		private delegate void __tc_SetDescriptor_deleg(RsaExDescriptor descriptor, Byte[] password);


		// Methods
		public DataObjectRsaEx(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.DORsaEx, offset) {
		}
	}

	/// <summary>
	/// Mirrors DataObjectRsaEx, but its crypt delegate takes an IV and it has no generate delegate.
	/// </summary>
	public class DataObjectAesEx : DataObject {
		private delegate void __tc_SetKey_deleg(CBU2AESKey key, CBU2AESKeyInfo keyInfo, Byte[] password);
		private delegate void __tc_ClearKey_deleg(CBU2AESKeyInfo keyInfo, Byte[] password);
		private delegate Byte[] __tc_CryptAes_deleg(Byte[] IV, Byte[] data, Byte[] password);
		private delegate void __tc_Clear_deleg(Byte[] password);
		private delegate AesExDescriptor __tc_GetDescriptor_deleg(Byte[] password);
		private delegate void __tc_SetDescriptor_deleg(AesExDescriptor descriptor, Byte[] password);


		// Methods
		public DataObjectAesEx(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.DOAesEx, offset) {
		}
	}

	/// <summary>
	/// The validate delegates return DateTime?, and the F variants take file paths where the others
	/// take byte arrays.
	/// </summary>
	public class DataObjectSignature : DataObject {
		private delegate Byte[] __tc_CalculateDigitalSignature_deleg(Byte[] data, Byte[] password);
		private delegate DateTime? __tc_ValidateDigitalSignature_deleg(Byte[] data, Byte[] signature, Byte[] password);
		private delegate void __tc_CalculateDigitalSignatureF_deleg(String dataFilePath, String signatureFilePath, Byte[] password);
		private delegate DateTime? __tc_ValidateDigitalSignatureF_deleg(String dataFilePath, String signatureFilePath, Byte[] password);
		private delegate SignatureData __tc_GetSignatureData_deleg(Byte[] password);
		private delegate void __tc_SetSignatureData_deleg(SignatureData signatureData, Byte[] password);
		private delegate CBU2RSAKey __tc_GenerateA_deleg(CBU2RSAKeyInfo keyInfo, Byte[] password);
		private delegate CBU2RSAKey __tc_GenerateB_deleg(CBU2RSAKeyInfo keyInfo, Byte[] password);
		private delegate void __tc_SetKeys_deleg(CBU2RSAKey keyA, CBU2RSAKeyInfo keyInfoA, CBU2RSAKey keyB, CBU2RSAKeyInfo keyInfoB, Byte[] password);


		// Methods
		public DataObjectSignature(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.DOSignature, offset) {
		}
	}

	/// <summary>
	/// The four-argument constructor passes flags to DataObject; the three-argument one uses the
	/// base constructor without flags.
	/// </summary>
	public class DataObjectBinding : DataObject {
		public static UInt32 BIND_LOCAL_FLAG = 1;
		private delegate byte[] __tc_GenerateActivation_deleg(byte[] password);
		private delegate void __tc_Activate_deleg(byte[] activation, byte[] password);
		private delegate DOBindingStatus __tc_GetStatus_deleg(byte[] password);
		private delegate void __tc_Clear_deleg(byte[] password);
		private delegate void __tc_Bind_deleg(byte[] password);
		private delegate bool __tc_Verify_deleg(byte[] password);
		private delegate void __tc_Init_deleg(byte[] password);


		// Methods
		public DataObjectBinding(uint handle, RAM ram, uint offset, uint flags) : base(handle, ram, DataObjectType.DOBinding, offset, flags) {
		}

		public DataObjectBinding(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.DOBinding, offset) {
		}
	}

	public partial class DataObjectExpirationDateEx : DataObject {
		private delegate void __tc_Inc_deleg(UInt32 days, Byte[] password);
		private delegate void __tc_Dec_deleg(UInt32 days, Byte[] password);
		private delegate UInt32 __tc_GetSecondsLeft_deleg();
		private delegate UInt32 __tc_GetDaysLeft_deleg();
		private delegate DateTime __tc_GetExpirationDate_deleg();
		private delegate void __tc_SetExpirationDateEx_deleg(DateTime value, DateTime timeStamp, Byte[] password);
		private delegate void __tc_SetExpirationDate_deleg(DateTime value, Byte[] password);
		private delegate void __tc_Unlimited_deleg(Byte[] password);
		private delegate void __tc_Clear_deleg(Byte[] password);
		private delegate bool __tc_Verify_deleg(Byte[] password);


		// Methods
		public DataObjectExpirationDateEx(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.DOExpirationDateEx, offset) {
		}

		/// <summary>
		/// Inc and Dec both forward 1, as a UInt32, to their two-argument overloads.
		/// </summary>
		public void Inc(Byte[] password) {
			this.Inc((UInt32) 1, password);
		}

		public void Dec(Byte[] password) {
			this.Dec((UInt32) 1, password);
		}
	}
}
