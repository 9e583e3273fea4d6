namespace CBIOS4NET
{
    /// <summary>
    /// Encapsulates the Rijndael keypair.
    /// </summary>
    public class RijndaelCryptKey
    {
        byte[] _key;
        byte[] _IV;

        /// <summary>
        /// Initializes an instance of the RijndaelCryptKey class with a specified encryption key 
        /// and initialization vector.
        /// </summary>
        /// <param name="Key">The encryption key.</param>
        /// <param name="IV"> The initialization vector.</param>
        /// <exception cref="CBIOSException">Thrown when both the key and the initialization vector are null.</exception>
        public RijndaelCryptKey(byte[] Key, byte[] IV)
        {
            // Only rejects the case where both parts are null; one null part is accepted.
            if (Key == null && IV == null)
                throw new CBIOSException((uint)CBIOSErrorCode.CBIOS_INVALID_PARAMETER);
            _key = Key;
            _IV = IV;
        }

        /// <summary>
        /// Enryption key field.
        /// </summary>
        public virtual byte[] EncryptionKey
        {
            get
            {
                return _key;
            }
            set
            {
                // Both setters require exactly 16 bytes; a null value throws
                // NullReferenceException at Length before the null check below.
                if (value.Length == 16)
                {
                    if (value == null && InitializationVector == null)
                        throw new CBIOSException((uint)CBIOSErrorCode.CBIOS_INVALID_PARAMETER);
                    _key = value;
                }
                else
                    throw new CBIOSException((uint)CBIOSErrorCode.CBIOS_INVALID_PARAMETER);
            }
        }

        /// <summary>
        /// Initialization vector field.
        /// </summary>
        public virtual byte[] InitializationVector
        {
            get
            {
                return _IV;
            }
            set
            {
                // Same 16-byte rule as EncryptionKey; the constructor does not check length.
                if (value.Length == 16)
                {
                    if (EncryptionKey == null && value == null)
                        throw new CBIOSException((uint)CBIOSErrorCode.CBIOS_INVALID_PARAMETER);
                    _IV = value;
                }
                else
                    throw new CBIOSException((uint)CBIOSErrorCode.CBIOS_INVALID_PARAMETER);
            }
        }

        private void Validate(byte[] Key, byte[] IV)
        {
            // Same rule as the constructor: at least one of Key or IV must be set.
            if (Key == null && IV == null)
                throw new CBIOSException((uint)CBIOSErrorCode.CBIOS_INVALID_PARAMETER);
        }

    }
}
