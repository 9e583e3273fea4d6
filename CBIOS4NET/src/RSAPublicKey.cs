namespace CBIOS4NET
{
    /// <summary>
    /// RSA Public key info.
    /// </summary>
    public class RSAPublicKey
    {
        /// <summary>
        /// Bit length is stored as given and not checked against the modulus array length.
        /// </summary>
        uint _bits;
        byte[] _modulus;
        byte[] _exponent;

        /// <summary>
        /// Initializes an instance of the RSAPublicKey class with a specified 
        /// number of bits, a specified modulus, a specified exponent.
        /// </summary>
        /// <param name="bits">The number of bits in the modulus.</param>
        /// <param name="modulus">The modulus.</param>
        /// <param name="exponent">The exponent.</param>
        public RSAPublicKey(uint bits, byte[] modulus, byte[] exponent)
        {
            // Arrays are stored by reference; later changes to the caller's arrays show through
            // this object.
            _bits = bits;
            _modulus = modulus;
            _exponent = exponent;
        }

        /// <summary>
        /// Initializes an instance of the RSAPublicKey class.
        /// </summary>
        public RSAPublicKey()
        {
        }

        /// <summary>
        /// Number of bits in the modulus.
        /// </summary>
        public virtual uint Bits
        {
            get
            {
                return _bits;
            }
            set
            {
                _bits = value;
            }
        }

        /// <summary>
        /// The modulus.
        /// </summary>
        public virtual byte[] Modulus
        {
            get
            {
                return _modulus;
            }
            set
            {
                _modulus = value;
            }
        }

        /// <summary>
        /// The exponent.
        /// </summary>
        public virtual byte[] Exponent
        {
            get
            {
                return _exponent;
            }
            set
            {
                _exponent = value;
            }
        }

    }
}
