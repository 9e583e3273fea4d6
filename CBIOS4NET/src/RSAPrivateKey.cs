namespace CBIOS4NET
{
    /// <summary>
    /// RSA Private key info.
    /// </summary>
    public class RSAPrivateKey
    {
        /// <summary>
        /// Plain holder; no field is checked against the others.
        /// </summary>
        uint _bits;
        byte[] _modulus;
        byte[] _publicExponent;
        byte[] _exponent;
        /// <summary>
        /// Two-dimensional array: one row per prime factor, as stored by the setter.
        /// </summary>
        byte[,] _prime;
        /// <summary>
        /// Laid out the same way as _prime, one row per prime.
        /// </summary>
        byte[,] _primeExponent;
        /// <summary>
        /// Stored as given; setters copy no arrays, so callers share them.
        /// </summary>
        byte[] _coefficient;
        /// <summary>
        /// Initializes an instance of the RSAPrivateKey class.
        /// </summary>
        public RSAPrivateKey()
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
        /// The Exponent.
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

        /// <summary>
        /// The public Exponent.
        /// </summary>
        public virtual byte[] PublicExponent
        {
            get
            {
                return _publicExponent;
            }
            set
            {
                _publicExponent = value;
            }
        }


        /// <summary>
        /// The prime factors.
        /// </summary>
        public virtual byte[,] PrimeFactors
        {
            get
            {
                return _prime;
            }
            set
            {
                _prime = value;
            }
        }

        /// <summary>
        /// The prime exponents.
        /// </summary>
        public virtual byte[,] PrimeExponents
        {
            get
            {
                return _primeExponent;
            }
            set
            {
                _primeExponent = value;
            }
        }

        /// <summary>
        /// The Coefficient.
        /// </summary>
        public virtual byte[] Coefficient
        {
            get
            {
                return _coefficient;
            }
            set
            {
                _coefficient = value;
            }
        }

    }
}
