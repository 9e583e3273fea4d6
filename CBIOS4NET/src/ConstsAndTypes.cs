using System;
using System.Runtime.InteropServices;
using CBIOS4NET.RFP;

namespace CBIOS4NET 
{
  // errors codes
  public enum CBIOSErrorCode : uint 
  {
    /// <summary>
    /// RFPFAIL sits apart from the sequential RFP ranges below. It is the catch-all failure value
    /// with every low bit set under the 0x8 high nibble.
    /// </summary>
    RFPFAIL = 0x8FFFFFFF,
    
    // RFP errors
    RFPERR_NOT_IMPL = 0x80000001,
    /// <summary>
    /// Implicit values follow 0x80000001, so this member is 0x80000002, the next is 0x80000003, and
    /// so on. Inserting a member here shifts every later code in this group.
    /// </summary>
    RFPERR_INVALID_ARG,
    RFPERR_UNEXPECTED,
    RFPERR_SMALL_BUF,
    
    /// <summary>
    /// Box-related RFP errors start a new block at 0x80000020 and then count up implicitly.
    /// </summary>
    RFPERR_NO_BOX = 0x80000020,
    RFPERR_TRANS_MASK_PRESENT,
    RFPERR_NO_TRANS_MASK,
    RFPERR_INVALID_TRANS_MASK,
    RFPERR_BOX_BAD_FORMAT,
    
    /// <summary>
    /// Data and signature errors start at 0x80000030. Members without an initializer take the
    /// previous value plus one.
    /// </summary>
    RFPERR_WRONG_PASS = 0x80000030,          //Wrong password string used for encryption or decryption
    RFPERR_WRONG_SIGNATURE,       //Incorrect digital signature found. Data is corrupted
    RFPERR_WRONG_KEY,             //RSA decryption error.
    RFPERR_BAD_DATA,              //Generic error for incorrect or corrupted data.
    RFPERR_UNCOMPATIBLE_STRUCT,
    RFPERR_CANNOT_OPEN_BOX,
    RFPERR_PARAM_DOES_NOT_EXISTS,
    RFPERR_PARAM_IS_ENCRYPTED,
    /// <summary>
    /// Library-level failures restart at 0x80000100, so RFPERR_CRYPTOLIB is 0x80000101.
    /// </summary>
    RFPERR_CBIOS = 0x80000100,
    RFPERR_CRYPTOLIB,
    /// <summary>
    /// This value is 1, which equals CBIOSERR_NOT_FOUND. Converting either code to a string may
    /// yield either name, so compare numbers rather than names.
    /// </summary>
    RFPWARN_NO_SIGNATURE = 0x00000001,
    
    
    
    
    /// <summary>
    /// CBIOS device codes use small values with the high bit clear, unlike the 0x8xxxxxxx RFP codes
    /// above.
    /// </summary>
    CBIOSERR_NOT_FOUND = 0x00000001,
    CBIOSERR_NOT_LOGGED = 0x00000002,
    CBIOSERR_WRONG_PARAM = 0x00000003,
    CBIOSERR_RAM1_NOT_EXIST = 0x00000004,
    CBIOSERR_RAM2_NOT_EXIST = 0x00000005,
    CBIOSERR_RAM3_NOT_EXIST = 0x00000006,
    CBIOSERR_BOX_IS_LOCKED = 0x00000007,
    CBIOSERR_EXT_ERROR = 0x00000008,
    CBIOSERR_NO_MEMORY = 0x00000009,

    /// <summary>
    /// CBU2-specific codes occupy the 0x0200 and 0x1000 ranges so they do not overlap the base
    /// CBIOS codes.
    /// </summary>
    CBIOSCBU2_ERR_NO_SPACE_IN_RAM4	= 0x00000201,
    CBIOSCBU2_ERR_NO_SPACE_IN_RAM5	= 0x00000202,
    CBIOSCBU2_ERR_CONFIG_LOCKED	= 0x00001010,
    CBIOSCBU2_ERR_LOAD_FIRMWARE	= 0x00001020,
    CBIOSCBU2_ERR_RAM4_NOT_EXIST	= 0x00001030,
    CBIOSCBU2_ERR_RAM5_NOT_EXIST	= 0x00001031,
    CBIOSCBU2_ERR_KEY_LOCKED	            = 0x00001032,
    CBIOSCBU2_ERR_KEY_NOTINITIALIZED	    = 0x00001033,
    CBIOSCBU2_ERR_CRYPTO_FAILED	            = 0x00001034,

    //additional errros
    CBIOSERR_BOX_NOT_OPENED = 0x00000021,
    CBIOSERR_BOX_ALREADY_OPENED = 0x00000022,
    CBIOSERR_TOO_MANY_BOXES_OPEN = 0x00000023,
    CBIOSERR_BOX_NOT_FOUND = 0x00000024,
    CBIOSERR_APP_NOT_FOUND = 0x00000025,
    CBIOSERR_BOX_NOT_SUPPORTED = 0x00000026,
    CBIOSERR_OUT_OF_RANGE = 0x00000027,
    CBIOSERR_BOX_NOT_FORMATTED = 0x00000028,
    CBIOSERR_CORRUPTED_DATA = 0x00000029,
    CBIOSERR_NO_SPACE_IN_RAM1 = 0x0000002A,
    CBIOSERR_NO_SPACE_IN_RAM2 = 0x0000002B,
    CBIOSERR_NO_SPACE_IN_RAM3 = 0x0000002C,
    CBIOSERR_APP_ALREADY_EXISTS = 0x0000002D,
    CBIOSERR_BOX_ALREADY_LOGGED = 0x0000002E,
    CBIOSERR_BOX_NOT_LOGGED = 0x0000002F,
    CBIOSERR_EXTENDED_MODE = 0x00000030,
    CBIOSERR_NOT_EXTENDED_MODE = 0x00000031,
    CBIOSERR_LOCK_TIMEOUT = 0x00000032,
    CBIOSERR_WRONG_SIGNATURE = 0x00000033,
    CBIOSERR_WRONG_KEY = 0x00000034,
    CBIOSERR_NOT_INITIALIZED = 0x00000035,
    CBIOSERR_NOT_LICENCED = 0x00000036,
    CBIOSERR_NO_SPACE = 0x00000037,
    CBIOSERR_CRC_ERROR = 0x00000038,
    CBIOSERR_NO_FREE_LICENCE = 0x00000039,
    CBIOSERR_INVALID_HANDLE = 0x0000003A, 
    CBIOSERR_NOT_IMPLEMENTED = 0x00000040,
    CBIOSERR_CONN_REFUSED = 0x00000060,
    CBIOSERR_WRONG_SRV_PASSWD	= 0x00000061,
    CBIOSERR_HANDSHAKE = 0x00000062,
    CBIOSERR_NOT_CONNECTED	= 0x00000063,
    CBIOSERR_ALREADY_CONNECTED = 0x00000064,
    CBIOSERR_TOO_MANY_CONNECTIONS = 0x00000065,
   

    // TEOS reply_status
    TEOSERR_NOT_IMPLEMENTED	= 0x00000041,
    TEOSERR_WRONG_PARAMETER	= 0x00000042,
    TEOSERR_BUFFER_TOO_SHORT   = 0x00000043,
    TEOSERR_CORRUPTED_DATA = 0x00000044,
    TEOSERR_MODIFIED_DATE  = 0x00000045,
    TEOSERR_EXPIRED        = 0x00000046,
    TEOSERR_NO_HANDLES     = 0x00000047,
    TEOSERR_NO_MEMORY      = 0x00000048,
    /// <summary>
    /// 0x4b is listed out of numeric order. Its value is explicit, so reordering these lines does
    /// not change it.
    /// </summary>
    TEOSERR_ALREADY_EXISTS = 0x0000004b,
    TEOSERR_DO_NOT_FOUND                   = 0x00000049,
    TEOSERR_NO_USAGE_COUNTER     = 0x0000004a,
    TEOSERR_CRC_ERROR            = 0x0000004c,
    TEOSERR_FILE_NOT_FOUND       = 0x0000004d,
    TEOSERR_FILE_ACCESS_ERROR    = 0x0000004e,
    TEOSERR_REF_NO_BASE_FIELD    = 0x0000004f,
    TEOSERR_READ_ONLY            = 0x00000050,
    TEOSERR_NOT_SUPPORTED        = 0x00000051,

    /// <summary>
    /// Errors raised by this .NET layer itself use the 0x70000000 range, keeping them apart from
    /// device and RFP codes.
    /// </summary>
    CBIOS4NETERR_TO_LONG_PASSWORD = 0x70000001,
    CBIOS4NETERR_TO_LONG_LABEL = 0x70000002,
    CBIOS4NETERR_APP_NOT_OPENED = 0x70000003,
    CBIOS4NETERR_TO_LONG_DO_NAME = 0x70000004,
    CBIOS4NETERR_DO_NOT_SUPPORTED = 0x70000005,
    // Invalid argument given to this .NET layer: the driver's wrong-parameter code.
    CBIOS_INVALID_PARAMETER = CBIOSERR_WRONG_PARAM,

  }

	public delegate void CBIOSNotifyEventHandler(CBIOSNotifyEventArgs e);

  /// <summary>
  /// The unsafe void* parameter means only code compiled with /unsafe can create or invoke this
  /// delegate.
  /// </summary>
  internal unsafe delegate UInt32 StartDeleg(void* arg);

  /// <summary>
  ///	Type of protection device to communicate with.
  /// </summary>
  public enum BoxTypeInfo 
  {
    /// <summary>
    ///	Unknown device type.
    /// </summary>
    UNKNOWN = -1, 
    /// <summary>
    ///	First generation cryptobox -CBU;
    /// </summary>
    CBU = 0, 
    /// <summary>
    ///	Second generation cryptobox - CBU2;
    /// </summary>
    CBU2 = 1
  }

  /// <summary>
  /// Method of encryption (defaulted to 256-bit Rijndael OFB)
  /// </summary>
  public enum CBU2AESKeyMode
  {
    /// <summary>
    /// Each name here is numerically equal to a RijndaelCryptKey member, because SetKey casts
    /// between the two enums without any mapping.
    /// </summary>
    OFB = 1,
    CBC_ENCRYPT = 2,
    CBC_DECRYPT = 3,
  }

  /// <summary>
  /// Access rules for using and setting keys stored in the <see cref="CBU2"/>.
  /// </summary>
  public enum CBU2KeyAccess
  {
    /// <summary>
    /// USE_ rules occupy the high nibble and SET_ rules the low nibble, so one USE_ value OR one
    /// SET_ value gives a full rule. For example, USE_ACCESS_ALWAYS|SET_ACCESS_APW is 0x13.
    /// </summary>
    USE_ACCESS_NEVER = 0x00,
    USE_ACCESS_ALWAYS = 0x10,
    USE_ACCESS_UPW = 0x20,
    USE_ACCESS_APW = 0x30,
    USE_ACCESS_LOCK = 0x40,
    /// <summary>
    /// SET_ACCESS_NEVER and USE_ACCESS_NEVER are both 0. Omitting either half of the OR therefore
    /// means "never" for that half.
    /// </summary>
    SET_ACCESS_NEVER = 0x00,
    SET_ACCESS_ALWAYS = 0x01,
    SET_ACCESS_UPW = 0x02,
    SET_ACCESS_APW = 0x03,
    SET_ACCESS_LOCK = 0x04,
  }

	/// <summary>
	/// Non-negative values mean a key stored in the device. The negative values pick built-in or
	/// absent keys instead of a cell index.
	/// </summary>
	public enum AesExKeyLocation 
	{ 
		/// <summary>
		/// The key is stored in the <see cref="CBU2"/>.
		/// </summary>
		aesKeyCell = 0,
		/// <summary>
		/// Specifies that key is absent.
		/// </summary>
		absent = -1,
		/// <summary>
		/// Specifies fixed key predefined by Cyber Lock.
		/// </summary>
		fixedAes = -2, 
		/// <summary>
		/// Specifies application private key stored on user computer.
		/// See <see cref="CBDataObject"/> with type 1.2.1.9.
		/// </summary>
		privateAes = -3, 
		/// <summary>
		/// Specifies session key generated by <see cref="CBU2"/> and intended
		/// for secured communication between vendor software
		/// and <see cref="CBU2"/>.
		/// </summary>
		sessionAes = -4
	}
  
  /// <summary>
	/// Defines the class of AES encryption key.
  /// </summary>
  /// <remarks>
  /// Despite things like request signing and data encryption may operate with 
  /// different keys, only one of them can be used at one time.
  /// </remarks>
	public struct AesExDescriptor
	{
		/// <summary>
		/// Specifies index of the cell.
		/// </summary>                        
		public UInt32 keyIndex;
		/// <summary>
		///		Specifies location of the key. 
		/// </summary>
		public AesExKeyLocation location;
		/// <summary>
		///	(Un)Locking strategy. This is combination of values of CBU2KeyAccess enumeration,
		///	e.g. USE_ACCESS_ALWAYS|SET_ACCESS_APW. 
		///		0xXYZZ: where X-register 0..2, Y-Use 0..3,Z-Set 0..4 
		/// </summary>
		public CBU2AESKeyMode mode;
		/// <summary>
		///	Specifies whether the key is updatable.
		/// </summary>
		public UInt32 updateDescr;
		/// <summary>
		///	Specifies reserved parameter. In most cases just set it to zero.
		/// </summary>
		public UInt32 reserved;
	}

  /// <summary>
  /// Defines the class of RSA encryption key
  /// </summary>
  public enum CBU2RSAKeyMode 
  {
    /// <summary>
    /// The key type occupies the low bits (1 or 2) and the padding flag is 16. A full mode is built
    /// by OR, for example PRIV_KEY|RSAREF_PADDING is 18.
    /// </summary>
    PUBL_KEY = 1,
    PRIV_KEY = 2,
    /// <summary>
    /// Zero padding is the default, so PUBL_KEY alone means public key with this padding.
    /// </summary>
    MELDAVIA_PADDING = 0,
    RSAREF_PADDING = 16,
  }

	public enum RsaExKeyLocation 
	{
		/// <summary>
		/// The key is stored in the <see cref="CBU2"/>.
		/// </summary>
		rsaKeyCell = 0,
		/// <summary>
		/// Specifies that key is absent.
		/// </summary>
		absent = -1,
		/// <summary>
		/// Specifies public portion of  1024-bit RSA key pair 
		/// generated by license distributor (see <see cref="CBU2"/>).
		/// </summary>
		distributorPublic = -2, 
		/// <summary>
		/// Specifies private portion of 512-bit RSA key pair
		/// generated by CryptoBox dynamically. This key is unknown 
		/// to distributor but available for protected software.
		/// </summary>
		clientPrivate = -3
	}

  
  /// <summary>
  /// Specifies type of RSA key used <see cref="RsaExDescriptor"/>
  /// </summary>
  public enum RSAKeyType 
  {
    InternalRSA_DISTR_PUBL = 1,
    InternalRSA_CLIENT_PRIV = 2,
  }

  /// <summary>
	/// Defines the class of RSA encryption key
  /// </summary>
  /// <remarks>
  /// See item 5.1 RSA Key type in Cyber Lock Developer Guide.
  /// </remarks>
	public struct RsaExDescriptor
	{
		/// <summary>
		/// Laid out in the same field order as AesExDescriptor.
		/// </summary>
		public UInt32 keyIndex;
		public RsaExKeyLocation location;
		/// <summary>
		/// 0xXYZZ: where X-register 0..2, Y-Use 0..3,Z-Set 0..4 
		/// </summary>
		public CBU2RSAKeyMode mode;
		public UInt32 updateDescr;
		public UInt32 reserved;
	}
  
	public enum SignatureHashType
	{
		MD5Hash = 0
	}

	public enum SignatureTimestampType
	{
		None = 0,
		/// <summary>
		/// The timestamp size is 4 when enabled, or 0 for none.
		/// </summary>
		Default = 4
	}

	public struct SignatureData
	{
		public RsaExDescriptor keyA;
		public RsaExDescriptor keyB;
		public SignatureHashType hashType;
		public SignatureTimestampType timeStampSize;
	};

  /// <summary>
  ///	Box model which represents features of the connected hardware lock.
  /// </summary>
  public enum BoxModelInfo
  {
    /// <summary>
    ///	Legacy CBU1 hardware lock.
    /// </summary>
    CB_MODEL_LEGACY = 0,
    /// <summary>
    /// Versa CBU1 hardware lock.    
    /// </summary>
    CB_MODEL_VERSA = 1,
    /// <summary>
    /// eXtreme Small CBU2 (i.e. CC101) hardware lock.
    /// </summary>
    CB_MODEL_XS = 2,
    /// <summary>
    ///		eXtreme Large CBU2 (i.e. CC201) hardware lock.
    /// </summary>
    CB_MODEL_XL = 3,
    /// <summary>
    ///		eXtreme Small CTU (i.e. CC121) hardware lock.
    /// </summary>
    CT_MODEL_XS	= 18,
    /// <summary>
    ///		eXtreme Large CTU (i.e. CC221) hardware lock.
    /// </summary>
    CT_MODEL_XL	= 19,
    /// <summary>
    ///		eXtreme 2048 CTU (i.e. CC622) hardware lock.
    /// </summary>
    CT_MODEL_2048	= 32,
  }

  /// <summary>   
  ///	Level of access to CBU2 hardware lock memory.
  /// </summary>
  public enum BoxLoginInfo
  {
    /// <summary>   
    ///	 	Cyber Lock main RAM area (RAM1) can be accessed partially in read/write, 
    ///	 	according to the protection options settings, and fully read-only. Cyber 
    /// Lock extended RAM areas (RAM2, RAM3) cannot be accessed. 
    /// </summary>
    UserLogin = 1, 
    ///	<summary> 
    ///	 	Cyber Lock RAM area(s) (RAM1, RAM2 and RAM3 depending on configuration)
    ///	 	can be accessed in both read and write mode. 
    /// </summary>
	AdminLogin = 2
  }

  /// <summary>   
  ///	Designates memory area in hardware protection key.
  /// </summary>
  public enum RAM
  {
    /// <summary>
    /// Main RAM area used for storing DataObjects.  
    /// </summary>
    RAM1 = 0x01, 
    /// <summary>   
    /// Extended RAM area used for storing DataObjects.  
    /// </summary>
    RAM2 = 0x02, 
    /// <summary>   
    /// Extended RAM area used for storing DataObjects.  
    /// </summary>
    RAM3 = 0x03
  }

  /// <summary>   
  ///	Types of notification.
  /// </summary>
  public enum CBIOSBoxNotificationType
  {
    /// <summary>
    /// The implicit values that follow are BoxRemoved = 2 and BoxChanged = 3.
    /// </summary>
    CBIOS_BoxAttached = 1, 
    CBIOS_BoxRemoved, 
    CBIOS_BoxChanged
  }

  /// <summary>   
  ///	Binding status of hardware lock.
  /// </summary>
  public enum DOBindingStatus
  {
    /// <summary>   
    ///	Hardware lock can be bound to hardware -- all requirements are there.
    /// </summary>
    Unbound, 
    /// <summary>   
    ///	Hardware lock is already bound to hardware.
    /// </summary>
    Bound, 
    /// <summary>   
    ///	Hardware lock is bound (i.e. activated) and can be used to run program.
    /// </summary>
    Activated
  }

  /// <summary>
  /// Explicit values are not in source order. The CDO members equal the matching DO value plus 100,
  /// for example CDORunCounter 105 pairs with DORunCounter 5.
  /// </summary>
  public enum DataObjectType
  {
    DOExpirationDate = 1, 
    DOExpirationDateEx = 2, 
    DONumberOfDays = 3, 
    DOTimeAllowed = 4,
    DORunCounter = 5, 
    DODWORD = 9, 
    DOPasswordHash = 6, 
    DOAppCRC = 12,
    DOAppHash = 11, 
    DOMemory = 13, 
    DONetLicence = 8,
    DORsa = 14,          
    DORsaDistibutor = 15,
    DORsaClient = 16,
    DOAes = 17,          
    DOAesFixed = 18,
    DOAesPrivate = 19,
    DOAesSession = 20,   
    DORsaEx = 21,        
    DOAesEx = 22,        
    DOSignature = 23,    
    DONetLicenceEx = 24, 
    DOBinding = 26,
    // Named by the activation builder, served by no data-object class: the unused numbers.
    DOCounter = 7, DORemainder = 10, DOCryptedData = 25,
    CDOExpirationDateTime = 102,
    CDONumberOfDays = 103,
    CDOTimeAllowed = 104,
    CDORunCounter = 105,
    CDOPasswordHash = 106,
    CDOAppCRC = 112,
    CDOAppHash = 111,
    CDOBinding = 126,
    CDOMemory = 113
  }
  
  
  /// <summary>
  /// bNetLic is a byte, not bool, so nonzero means network licences and zero means local.
  /// </summary>
  public struct DONetLicenceExData
  {
    /// <summary>
    /// Indicates in what mode DO NetLicenceEx should be created/updated.
    /// True indicated network licenses,
    /// false indicates local.
    /// </summary>
    public byte bNetLic;

    /// <summary>
    /// Rule ID of the DO
    /// </summary>
    public byte bRuleId;

    /// <summary>
    /// Reserved value. May be used in the future.
    /// </summary>
    public UInt16 wReserved;
  }

  /// <summary>
  /// Note the numbering is the reverse of BoxLoginInfo, where User is 1 and Admin is 2 but Admin
  /// here is 0.
  /// </summary>
  public enum CryptoboxLoginType
  {
    Admin = 0,
    User = 1
  }
}


namespace CBIOS4NET.RFP
{
  public enum ActionType
  {
    DO_SET		  = 1,
    DO_INC		  = 2,
    DO_DEC 		  = 3,
    DO_CLEAR	  = 4,
    DO_UNLIMITED	= 5,
    /// <summary>
    /// DO_BIND shares value 2 with DO_INC. The receiving side cannot tell them apart by number.
    /// </summary>
    DO_BIND		  = 2,
    DO_VERIFY		  = 6
  }

  public enum ActivationRecordUpdateMode 
  {
    /// <summary>
    /// Update and Check_Fails are both 0, so a mode of 0 means both. Check_Ignore is a separate
    /// 0x10 bit that can be OR-ed with the low modes.
    /// </summary>
    Update		                = 0x00000000,
    Overwrite	                = 0x00000001,
    Create	                  = 0x00000002,
    Check_Fails	              = 0x00000000,
    Delete	                  = 0x00000003,	// old name: REQUEST_DELETE_ACTIV_RECORD
    Check_Ignore              = 0x00000010 // old name: REQUEST_IGNORE_ACTIV_RECORD_PARAMS
  }
  
  public enum RequestEncryptionMask
  {
    /// <summary>
    /// Each member is a single bit, except REQUEST_ALL (0xF), which is the union of the four bits.
    /// Masks are combined with OR.
    /// </summary>
    REQUEST_NONE		       = 0x0,
    REQUEST_TRANS_MARK     = 0x1,
    REQUEST_USER_ID        = 0x2,
    REQUEST_PROJ_ID        = 0x4,
    REQUEST_PARAM	         = 0x8,
    REQUEST_ALL		         = 0xF,
  }
  
  public interface IRequestBaseParameters
  {
    Nullable<UInt32> UserId { get;}
    Nullable<UInt32> ProjectId { get;}
    /// <summary>
    ///	User parameter controlling RFP process 
    /// </summary>
    Nullable<UInt32> UserParameter { get;}
    RequestEncryptionMask NotEncryptedMask { get;}
  }
}

namespace DataProtection
{
  /// <summary>   Supported Keys type</summary>
  public enum DPEncryptionKeyType
  {
    /// <summary>
    /// This is the only key type, so the enum default value 0 selects it.
    /// </summary>
    RIJNDAEL_256_OFB	= 0,
  }
}
