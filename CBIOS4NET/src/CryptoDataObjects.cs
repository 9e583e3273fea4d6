/*
 * Wraps each kind of protected data object held in a box's RAM as a typed subclass of
 * CryptoDataObject. Each constructor fixes the object's DataObjectType and forwards the handle,
 * RAM and offset. Typed values become the byte buffers the base works on: uints through
 * BitConverter in the machine's byte order, and strings and dates through the base GetByteArray
 * helpers. Writes go through base.Run with an operation value of 1, the encoded buffer, a
 * signature and an optional password. Verify, Clear, Inc, Dec and Unlimited forward to the base
 * class. Every short overload passes a null byte[] password, so a subclass overriding the byte[]
 * overload also intercepts those shortcuts.
 */
namespace CBIOS4NET
{
    using System;
    using System.Data;
    using System.Resources;
    using System.Runtime.CompilerServices;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;
    using System.Security;
    using System.Security.Cryptography;
    using System.Text;
    using System.Windows.Forms;

    /// <summary>
    /// Stores an application name as a CDOAppHash object; the name is turned into bytes by the base
    /// GetByteArray(string), not by an Encoding chosen here.
    /// </summary>
    public class CryptoDataObjectAppNameHash : CryptoDataObject, IDOVerifiable
    {
        public CryptoDataObjectAppNameHash(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.CDOAppHash, offset)
        {
        }

        /// <summary>
        /// Identical to the three-argument Set except that the password slot given to Run is null.
        /// </summary>
        public void Set(string value, byte[] signature)
        {
            byte[] buffer = GetByteArray(value);
            base.Run(1, buffer, signature, null);
        }

        public void Set(string value, byte[] signature, byte[] password)
        {
            byte[] buffer = GetByteArray(value);
            base.Run(1, buffer, signature, password);
        }

        /// <summary>
        /// Public virtual forwarder to the base check; U1 marshals the bool as a single byte for
        /// native callers.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify(string password) => 
            base.Verify(password);

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify(byte[] password) => 
            base.Verify(password);

        /// <summary>
        /// The cast to byte[] selects the byte[] overload; a bare null would be ambiguous between
        /// the string and byte[] overloads and would not compile.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify() => 
            this.Verify((byte[]) null);

        /// <summary>
        /// Adds nothing to the base disposal. The attribute lets corrupted-state exceptions raised
        /// during native cleanup reach handlers in this call path on .NET Framework.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            base.Dispose(disposing);
        }
    }

    public partial class CryptoDataObjectBinding : CryptoDataObject, IDOVerifiable, IDOClearable
    {
        /// <summary>
        /// Static readonly rather than const, so callers read the value at run time instead of
        /// compiling the number into their own assemblies.
        /// </summary>
        public static readonly uint BindLocalFlag = 1;

        /// <summary>
        /// This is the only constructor that passes flags to the base, for example BindLocalFlag;
        /// the three-argument form omits them.
        /// </summary>
        public CryptoDataObjectBinding(uint handle, RAM ram, uint offset, uint flags) : base(handle, ram, DataObjectType.CDOBinding, offset, flags)
        {
        }

        public CryptoDataObjectBinding(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.CDOBinding, offset)
        {
        }

        /// <summary>
        /// Forwards a null password to the password-taking GetStatus.
        /// </summary>
        public DOBindingStatus GetStatus() => 
            this.GetStatus(null);

        /// <summary>
        /// A binding carries no caller data, so Run receives an empty, non-null buffer and only the
        /// signature, plus an optional password, gives the write its content.
        /// </summary>
        public void Init(byte[] signature)
        {
            byte[] buffer = new byte[0];
            base.Run(1, buffer, signature, null);
        }

        public void Init(byte[] signature, byte[] password)
        {
            byte[] buffer = new byte[0];
            base.Run(1, buffer, signature, password);
        }

        /// <summary>
        /// Bind, GenerateActivation and Activate without a password argument all forward null as
        /// the password.
        /// </summary>
        public void Bind()
        {
            this.Bind(null);
        }

        public byte[] GenerateActivation() => 
            this.GenerateActivation(null);

        public void Activate(byte[] activation)
        {
            this.Activate(activation, null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify(string password) => 
            base.Verify(password);

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify(byte[] password) => 
            base.Verify(password);

        /// <summary>
        /// Same null-cast shortcut as the other data objects, landing on the virtual byte[]
        /// overload.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify() => 
            this.Verify((byte[]) null);

        public virtual void Clear(string password)
        {
            base.Clear(password);
        }

        public virtual void Clear(byte[] password)
        {
            base.Clear(password);
        }

        public virtual void Clear()
        {
            // Routed through the virtual byte[] overload, so an override of Clear(byte[]) also
            // governs this call.
            this.Clear((byte[]) null);
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            base.Dispose(disposing);
        }

        private delegate void __tc_Activate_deleg(byte[] activation, byte[] password);

        private delegate void __tc_Bind_deleg(byte[] password);

        private delegate byte[] __tc_GenerateActivation_deleg(byte[] password);

        private delegate DOBindingStatus __tc_GetStatus_deleg(byte[] password);
    }

    public partial class CryptoDataObjectExpirationDateTime : CryptoDataObject, IDOVerifiable, IDOClearable, IDOIncrementable, IDODecrementable, IDOUnlimitable
    {
        /// <summary>
        /// Unlike the other data objects, writes here use the Run overload with an extra 0 argument
        /// before the buffer.
        /// </summary>
        public CryptoDataObjectExpirationDateTime(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.CDOExpirationDateTime, offset)
        {
        }

        /// <summary>
        /// The time stamp is typed as ValueType so that null can mean "no time stamp" while a
        /// DateTime can still be passed boxed.
        /// </summary>
        private void Set(System.DateTime value, System.ValueType timeStamp, byte[] signature, byte[] password)
        {
            byte[] buffer = GetByteArray(value, timeStamp);
            base.Run(1, 0, buffer, signature, password);
        }

        public void Set(System.DateTime value, System.DateTime timeStamp, byte[] signature, byte[] password)
        {
            // Assigning the DateTime to a ValueType boxes it to fit GetByteArray(DateTime,
            // ValueType); the overloads without a time stamp pass null in that slot.
            ValueType type = timeStamp;
            byte[] buffer = GetByteArray(value, type);
            base.Run(1, 0, buffer, signature, password);
        }

        public void Set(System.DateTime value, byte[] signature)
        {
            // Encodes the date with a null time stamp and sends a null password, so only value and
            // signature vary.
            byte[] buffer = GetByteArray(value, null);
            base.Run(1, 0, buffer, signature, null);
        }

        public void Set(System.DateTime value, byte[] signature, byte[] password)
        {
            byte[] buffer = GetByteArray(value, null);
            base.Run(1, 0, buffer, signature, password);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify(string password) => 
            base.Verify(password);

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify(byte[] password) => 
            base.Verify(password);

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify() => 
            this.Verify((byte[]) null);

        public virtual void Clear(string password)
        {
            base.Clear(password);
        }

        public virtual void Clear(byte[] password)
        {
            base.Clear(password);
        }

        public virtual void Clear()
        {
            this.Clear((byte[]) null);
        }

        /// <summary>
        /// Inc and Unlimited always require a signature, while Dec and Clear take only an optional
        /// password.
        /// </summary>
        public virtual void Inc(uint value, byte[] signature, string password)
        {
            base.Inc(value, signature, password);
        }

        public virtual void Inc(uint value, byte[] signature, byte[] password)
        {
            base.Inc(value, signature, password);
        }

        /// <summary>
        /// Passes an explicit (byte[]) null so that the string/byte[] overload pair resolves
        /// without ambiguity.
        /// </summary>
        public virtual void Inc(uint value, byte[] signature)
        {
            this.Inc(value, signature, (byte[]) null);
        }

        public virtual void Inc(byte[] signature, string password)
        {
            base.Inc(signature, password);
        }

        public virtual void Inc(byte[] signature, byte[] password)
        {
            base.Inc(signature, password);
        }

        public virtual void Inc(byte[] signature)
        {
            this.Inc(signature, (byte[]) null);
        }

        /// <summary>
        /// Dec overloads carry no signature; the amount form and the amount-less form map to
        /// separate base methods.
        /// </summary>
        public virtual void Dec(uint value, string password)
        {
            base.Dec(value, password);
        }

        public virtual void Dec(uint value, byte[] password)
        {
            base.Dec(value, password);
        }

        public virtual void Dec(uint value)
        {
            this.Dec(value, (byte[]) null);
        }

        public virtual void Dec(string password)
        {
            base.Dec(password);
        }

        public virtual void Dec(byte[] password)
        {
            base.Dec(password);
        }

        public virtual void Dec()
        {
            this.Dec((byte[]) null);
        }

        public virtual void Unlimited(byte[] signature, string password)
        {
            base.Unlimited(signature, password);
        }

        public virtual void Unlimited(byte[] signature, byte[] password)
        {
            base.Unlimited(signature, password);
        }

        public virtual void Unlimited(byte[] signature)
        {
            this.Unlimited(signature, (byte[]) null);
        }

        private static byte[] CreateSignature(System.DateTime value, System.ValueType timeStamp, int boxName, RSAParameters rsaKeyPair) => 
            CreateSignature(GetByteArray(value, timeStamp), boxName, rsaKeyPair);

        /// <summary>
        /// Builds the same buffer the matching Set overload sends, GetByteArray(value, boxed
        /// timeStamp). It then hands that buffer to the base CreateSignature with boxName and the
        /// RSA key, so the signature covers exactly those bytes.
        /// </summary>
        public static byte[] CreateSignature(System.DateTime value, System.DateTime timeStamp, int boxName, RSAParameters rsaKeyPair)
        {
            ValueType data = timeStamp;
            return CreateSignature(GetByteArray(value, data), boxName, rsaKeyPair);
        }

        /// <summary>
        /// Counterpart of Set without a time stamp: the buffer is encoded with a null time stamp
        /// before signing.
        /// </summary>
        public static byte[] CreateSignature(System.DateTime value, int boxName, RSAParameters rsaKeyPair) => 
            CreateSignature(GetByteArray(value, null), boxName, rsaKeyPair);

        private delegate uint __tc_GetDaysLeft_deleg();

        private delegate System.DateTime __tc_Get_deleg();
    }

    public partial class CryptoDataObjectMemory : CryptoDataObject
    {
        /// <summary>
        /// Unlike the other classes it imposes no value format and implements none of the IDO
        /// interfaces; callers deal in raw bytes.
        /// </summary>
        public CryptoDataObjectMemory(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.CDOMemory, offset)
        {
        }

        public virtual void Set(byte[] value, byte[] signature, byte[] password)
        {
            // value goes to Run unconverted, so whatever bytes the caller supplies are what is
            // written.
            base.Run(1, value, signature, password);
        }

        public virtual void Set(byte[] value, byte[] signature)
        {
            // Routed through the virtual three-argument Set, so an override there also covers this
            // call.
            this.Set(value, signature, null);
        }

        /// <summary>
        /// GetSize and Get without arguments both forward a null password.
        /// </summary>
        public virtual int GetSize() => 
            this.GetSize(null);

        public virtual byte[] Get() => 
            this.Get(null);

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            base.Dispose(disposing);
        }

        private delegate byte[] __tc_Get_deleg(byte[] password);

        private delegate int __tc_GetSize_deleg(byte[] password);
    }

    /// <summary>
    /// Holds a day count as a uint and supports Verify, Clear, Inc, Dec and Unlimited.
    /// </summary>
    public class CryptoDataObjectNumberOfDays : CryptoDataObject, IDOVerifiable, IDOClearable, IDOIncrementable, IDODecrementable, IDOUnlimitable
    {
        public CryptoDataObjectNumberOfDays(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.CDONumberOfDays, offset)
        {
        }

        public void Set(uint value, byte[] signature)
        {
            // BitConverter yields four bytes in host order; on a little-endian host, 30 becomes 1E
            // 00 00 00.
            byte[] buffer = BitConverter.GetBytes(value);
            base.Run(1, buffer, signature, null);
        }

        public void Set(uint value, byte[] signature, byte[] password)
        {
            byte[] buffer = BitConverter.GetBytes(value);
            base.Run(1, buffer, signature, password);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify(string password) => 
            base.Verify(password);

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify(byte[] password) => 
            base.Verify(password);

        /// <summary>
        /// Null-cast shortcut onto the virtual byte[] Verify, as in the other verifiable objects.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Verify() => 
            this.Verify((byte[]) null);

        public virtual void Clear(string password)
        {
            base.Clear(password);
        }

        public virtual void Clear(byte[] password)
        {
            base.Clear(password);
        }

        public virtual void Clear()
        {
            this.Clear((byte[]) null);
        }

        public virtual void Inc(uint value, byte[] signature, string password)
        {
            base.Inc(value, signature, password);
        }

        public virtual void Inc(uint value, byte[] signature, byte[] password)
        {
            base.Inc(value, signature, password);
        }

        public virtual void Inc(uint value, byte[] signature)
        {
            this.Inc(value, signature, (byte[]) null);
        }

        public virtual void Inc(byte[] signature, string password)
        {
            base.Inc(signature, password);
        }

        public virtual void Inc(byte[] signature, byte[] password)
        {
            base.Inc(signature, password);
        }

        public virtual void Inc(byte[] signature)
        {
            this.Inc(signature, (byte[]) null);
        }

        public virtual void Dec(uint value, string password)
        {
            base.Dec(value, password);
        }

        public virtual void Dec(uint value, byte[] password)
        {
            base.Dec(value, password);
        }

        public virtual void Dec(uint value)
        {
            this.Dec(value, (byte[]) null);
        }

        public virtual void Dec(string password)
        {
            base.Dec(password);
        }

        public virtual void Dec(byte[] password)
        {
            base.Dec(password);
        }

        public virtual void Dec()
        {
            this.Dec((byte[]) null);
        }

        public virtual void Unlimited(byte[] signature, string password)
        {
            base.Unlimited(signature, password);
        }

        public virtual void Unlimited(byte[] signature, byte[] password)
        {
            base.Unlimited(signature, password);
        }

        public virtual void Unlimited(byte[] signature)
        {
            this.Unlimited(signature, (byte[]) null);
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            base.Dispose(disposing);
        }

        private delegate uint __tc_GetValue_deleg();
    }

    /// <summary>
    /// Stores a password value. Set encodes it with the base GetByteArray, while Verify encodes the
    /// candidate with Encoding.ASCII.
    /// </summary>
    public class CryptoDataObjectPasswordHash : CryptoDataObject
    {
        public CryptoDataObjectPasswordHash(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.CDOPasswordHash, offset)
        {
        }

        public void Set(string value, byte[] signature)
        {
            // A null password is forwarded to Run here; the three-argument overload lets the
            // caller supply one.
            byte[] buffer = GetByteArray(value);
            base.Run(1, buffer, signature, null);
        }

        public void Set(string value, byte[] signature, byte[] password)
        {
            byte[] buffer = GetByteArray(value);
            base.Run(1, buffer, signature, password);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool Verify(string value)
        {
            // Encoding.ASCII turns each character outside 0–127 into '?', so "café" is checked as
            // the bytes of "caf?". A null value makes GetBytes throw ArgumentNullException.
            byte[] buffer = Encoding.ASCII.GetBytes(value);
            // The second argument of this two-argument Verify is the optional password, left null
            // here.
            return this.Verify(buffer, (byte[]) null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool Verify(string value, byte[] password)
        {
            // Same ASCII encoding as the one-argument form; only the password slot differs.
            byte[] buffer = Encoding.ASCII.GetBytes(value);
            return this.Verify(buffer, password);
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            base.Dispose(disposing);
        }
    }

    /// <summary>
    /// Holds a run count as a uint with the same write, step and clear surface as the day counter,
    /// but it offers no Verify.
    /// </summary>
    public class CryptoDataObjectRunCounter : CryptoDataObject, IDOClearable, IDOIncrementable, IDODecrementable, IDOUnlimitable
    {
        public CryptoDataObjectRunCounter(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.CDORunCounter, offset)
        {
        }

        public void Set(uint value, byte[] signature)
        {
            // Encoded as four host-order bytes, for example 5 becomes 05 00 00 00 on a
            // little-endian host.
            byte[] buffer = BitConverter.GetBytes(value);
            base.Run(1, buffer, signature, null);
        }

        public void Set(uint value, byte[] signature, byte[] password)
        {
            byte[] buffer = BitConverter.GetBytes(value);
            base.Run(1, buffer, signature, password);
        }

        public virtual void Clear(string password)
        {
            base.Clear(password);
        }

        public virtual void Clear(byte[] password)
        {
            base.Clear(password);
        }

        public virtual void Clear()
        {
            // Forwards to the virtual byte[] Clear with a null password.
            this.Clear((byte[]) null);
        }

        public virtual void Inc(uint value, byte[] signature, string password)
        {
            base.Inc(value, signature, password);
        }

        public virtual void Inc(uint value, byte[] signature, byte[] password)
        {
            base.Inc(value, signature, password);
        }

        public virtual void Inc(uint value, byte[] signature)
        {
            this.Inc(value, signature, (byte[]) null);
        }

        public virtual void Inc(byte[] signature, string password)
        {
            base.Inc(signature, password);
        }

        public virtual void Inc(byte[] signature, byte[] password)
        {
            base.Inc(signature, password);
        }

        public virtual void Inc(byte[] signature)
        {
            this.Inc(signature, (byte[]) null);
        }

        public virtual void Dec(uint value, string password)
        {
            base.Dec(value, password);
        }

        public virtual void Dec(uint value, byte[] password)
        {
            base.Dec(value, password);
        }

        public virtual void Dec(uint value)
        {
            this.Dec(value, (byte[]) null);
        }

        public virtual void Dec(string password)
        {
            base.Dec(password);
        }

        public virtual void Dec(byte[] password)
        {
            base.Dec(password);
        }

        public virtual void Dec()
        {
            this.Dec((byte[]) null);
        }

        public virtual void Unlimited(byte[] signature, string password)
        {
            base.Unlimited(signature, password);
        }

        public virtual void Unlimited(byte[] signature, byte[] password)
        {
            base.Unlimited(signature, password);
        }

        public virtual void Unlimited(byte[] signature)
        {
            this.Unlimited(signature, (byte[]) null);
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            base.Dispose(disposing);
        }

        private delegate uint __tc_GetValue_deleg();
    }

    /// <summary>
    /// Holds an allowed time as a uint; its Verify takes a number of seconds to check rather than a
    /// password.
    /// </summary>
    public class CryptoDataObjectTimeAllowed : CryptoDataObject, IDOClearable, IDOIncrementable, IDODecrementable, IDOUnlimitable
    {
        public CryptoDataObjectTimeAllowed(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.CDOTimeAllowed, offset)
        {
        }

        public void Set(uint value, byte[] signature)
        {
            // Four host-order bytes; on a little-endian host, 60 becomes 3C 00 00 00.
            byte[] buffer = BitConverter.GetBytes(value);
            base.Run(1, buffer, signature, null);
        }

        public void Set(uint value, byte[] signature, byte[] password)
        {
            byte[] buffer = BitConverter.GetBytes(value);
            base.Run(1, buffer, signature, password);
        }

        public virtual void Clear(string password)
        {
            base.Clear(password);
        }

        public virtual void Clear(byte[] password)
        {
            base.Clear(password);
        }

        public virtual void Clear()
        {
            this.Clear((byte[]) null);
        }

        public virtual void Inc(uint value, byte[] signature, string password)
        {
            base.Inc(value, signature, password);
        }

        public virtual void Inc(uint value, byte[] signature, byte[] password)
        {
            base.Inc(value, signature, password);
        }

        public virtual void Inc(uint value, byte[] signature)
        {
            this.Inc(value, signature, (byte[]) null);
        }

        public virtual void Inc(byte[] signature, string password)
        {
            base.Inc(signature, password);
        }

        public virtual void Inc(byte[] signature, byte[] password)
        {
            base.Inc(signature, password);
        }

        public virtual void Inc(byte[] signature)
        {
            this.Inc(signature, (byte[]) null);
        }

        public virtual void Dec(uint value, string password)
        {
            base.Dec(value, password);
        }

        public virtual void Dec(uint value, byte[] password)
        {
            base.Dec(value, password);
        }

        public virtual void Dec(uint value)
        {
            this.Dec(value, (byte[]) null);
        }

        public virtual void Dec(string password)
        {
            base.Dec(password);
        }

        public virtual void Dec(byte[] password)
        {
            base.Dec(password);
        }

        public virtual void Dec()
        {
            this.Dec((byte[]) null);
        }

        public virtual void Unlimited(byte[] signature, string password)
        {
            base.Unlimited(signature, password);
        }

        public virtual void Unlimited(byte[] signature, byte[] password)
        {
            base.Unlimited(signature, password);
        }

        public virtual void Unlimited(byte[] signature)
        {
            this.Unlimited(signature, (byte[]) null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool Verify(uint seconds)
        {
            // The seconds are encoded exactly like Set's value, so 3600 becomes 10 0E 00 00 on a
            // little-endian host, before the base check.
            byte[] buffer = BitConverter.GetBytes(seconds);
            return this.Verify(buffer, (byte[]) null);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool Verify(uint seconds, byte[] password)
        {
            // As the one-argument form, but the caller's password goes in the second slot instead
            // of null.
            byte[] buffer = BitConverter.GetBytes(seconds);
            return this.Verify(buffer, password);
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            base.Dispose(disposing);
        }

        private delegate uint __tc_GetValue_deleg();
    }
}
