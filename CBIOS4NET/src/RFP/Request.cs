/*
 * Models request data. RequestBaseParameters is a settable bag of optional user id, project id,
 * user parameter and an encryption mask. RequestParameter pairs a Guid with a byte value and an
 * encrypted flag, and can copy that value into a natively allocated buffer. Request owns a native
 * request handle loaded from bytes and exposes its decoded fields read-only. RequestBuilder keeps
 * RequestParameter items in an ordered list behind ICollection. Throughout, a null Nullable<uint>
 * means the field was not supplied.
 */
namespace CBIOS4NET.RFP
{
    using CBIOS4NET;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Resources;
    using System.Runtime.CompilerServices;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;
    using System.Security;
    using System.Security.Cryptography;
    using System.Windows.Forms;

    public class RequestBaseParameters : IRequestBaseParameters
    {
        /// <summary>
        /// Null means the value was not supplied; zero is a real value distinct from absent.
        /// </summary>
        private Nullable<uint> _userId;
        private Nullable<uint> _userParameter;
        private Nullable<uint> _projectId;
        private RequestEncryptionMask _mask;

        public virtual Nullable<uint> UserId
        {
            get => 
                this._userId;
            set
            {
                this._userId = value;
            }
        }

        public virtual Nullable<uint> ProjectId
        {
            get => 
                this._projectId;
            set
            {
                this._projectId = value;
            }
        }

        public virtual Nullable<uint> UserParameter
        {
            get => 
                this._userParameter;
            set
            {
                this._userParameter = value;
            }
        }

        public virtual RequestEncryptionMask NotEncryptedMask
        {
            get => 
                this._mask;
            set
            {
                this._mask = value;
            }
        }
    }

    public class RequestParameter : IDisposable
    {
        private System.Guid _guid;
        private byte[] _value;
        private bool _encrypted;
        /// <summary>
        /// Native buffer from the latest get_data; null when none is held.
        /// </summary>
        private unsafe byte* _data;

        /// <summary>
        /// Allocates Value.Length bytes through Module1.@new, copies Value into them with
        /// Marshal.Copy, and keeps the pointer in _data for free_data. Pair each call with
        /// free_data: a second call overwrites _data, and the earlier buffer is then known only
        /// through the pointer returned before.
        /// </summary>
        internal unsafe byte* get_data()
        {
            void* voidPtr = Module1.@new((ulong) this.Value.Length);
            this._data = (byte*) voidPtr;
            IntPtr destination = new IntPtr(voidPtr);
            Marshal.Copy(this.Value, 0, destination, this.Value.Length);
            return this._data;
        }

        internal unsafe void free_data()
        {
            byte* pData = this._data;
            // A null _data means there is no current buffer, so there is nothing to release.
            if (pData != null)
            {
                // _data is reset to null after release, so a second free_data call does nothing.
                Module1.delete((void*) pData, (ulong) 1L);
                this._data = null;
            }
        }

        public unsafe RequestParameter(System.Guid guid, byte[] value, [MarshalAs(UnmanagedType.U1)] bool encrypted)
        {
            this._guid = guid;
            this._value = value;
            this._encrypted = encrypted;
            // Starting at null makes free_data and Dispose harmless before any get_data call.
            this._data = (byte*) ((void*) 0L);
        }

        /// <summary>
        /// Only Dispose(true) reaches this; the class has no finalizer, so a buffer from get_data
        /// is released only by free_data or Dispose.
        /// </summary>
        private void DisposeManaged()
        {
            this.free_data();
        }

        public virtual System.Guid Guid
        {
            get => 
                this._guid;
            set
            {
                this._guid = value;
            }
        }

        /// <summary>
        /// Replacing Value does not touch a buffer already produced by get_data; that buffer keeps
        /// the old bytes until freed.
        /// </summary>
        public virtual byte[] Value
        {
            get => 
                this._value;
            set
            {
                this._value = value;
            }
        }

        public virtual bool Encrypted
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get => 
                this._encrypted;
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this._encrypted = value;
            }
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.DisposeManaged();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }

    public partial class Request : IRequestBaseParameters, IDisposable
    {
        /// <summary>
        /// Handle of the loaded native request; null means nothing is loaded.
        /// </summary>
        private unsafe void* hRequest;
        internal Nullable<uint> _transactionMark;
        internal Nullable<uint> _userId;
        internal Nullable<uint> _userParameter;
        internal Nullable<uint> _projectId;
        internal RequestEncryptionMask _mask;

        /// <summary>
        /// The handle is cleared before Load runs, so Load always starts from the "nothing loaded"
        /// state.
        /// </summary>
        public unsafe Request(byte[] data, DecryptKeys keys)
        {
            this.hRequest = (void*) 0L;
            this.Load(data, keys);
        }

        public unsafe Request(byte[] data)
        {
            this.hRequest = (void*) 0L;
            this.Load(data, null);
        }

        public unsafe Request()
        {
            this.hRequest = (void*) 0L;
        }

        /// <summary>
        /// Loads without decryption keys by forwarding null for them.
        /// </summary>
        public void Load(byte[] data)
        {
            this.Load(data, null);
        }

        /// <summary>
        /// All of these read the internal fields, so they reflect the last load and return null
        /// once FreeRequest has run.
        /// </summary>
        public virtual Nullable<uint> TransactionMark =>
            this._transactionMark;

        public virtual Nullable<uint> UserId =>
            this._userId;

        public virtual Nullable<uint> ProjectId =>
            this._projectId;

        public virtual Nullable<uint> UserParameter =>
            this._userParameter;

        public virtual RequestEncryptionMask NotEncryptedMask =>
            this._mask;

        /// <summary>
        /// Releases the handle through RFP_RequestFree and clears it only after
        /// CBIOSException.Verify returns. It then resets every decoded field, for example the mask
        /// to REQUEST_NONE and UserId to null, so a freed Request reads as empty. If Verify throws,
        /// the handle and fields keep their values.
        /// </summary>
        private unsafe void FreeRequest()
        {
            void* hRequest = this.hRequest;
            if (hRequest != null)
            {
                CBIOSException.Verify(Module1.RFP_RequestFree(hRequest));
                this.hRequest = null;
            }
            this._mask = RequestEncryptionMask.REQUEST_NONE;
            this._userId = null;
            this._userParameter = null;
            this._transactionMark = null;
            this._projectId = null;
        }

        /// <summary>
        /// True only when every bit of pattern is set in mask. With mask 0b0110, pattern 0b0100
        /// gives true, while pattern 0b0101 gives false because 0b0110 &amp; 0b0101 is 0b0100. A
        /// pattern of 0 is always true.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        private bool CheckMask(uint mask, uint pattern) => 
            ((mask & pattern) == pattern);

        /// <summary>
        /// Native state is released only on the disposing path; no finalizer calls this.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.FreeRequest();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            // SuppressFinalize follows the standard dispose pattern, so a subclass finalizer does
            // not run again after disposal.
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Adds an ordered parameter list to the settable base fields. Duplicates are allowed, and
    /// Contains and Remove match by reference because RequestParameter does not override Equals.
    /// </summary>
    public class RequestBuilder : RequestBaseParameters, ICollection<RequestParameter>
    {
        /// <summary>
        /// Created at construction and never replaced, so the collection members below never see a
        /// null list.
        /// </summary>
        private List<RequestParameter> _parameters = new List<RequestParameter>();

        public static byte[] MakeRequest(BoxInfo box, IRequestBaseParameters baseParams, string UPW, params RequestParameter[] @params)
        {
            new ThreadContext();
            throw new CBIOSException(0x80000020);
        }

        public byte[] MakeRequest(BoxInfo box, string UPW)
        {
            RequestParameter[] parameters = new RequestParameter[this.Count];
            this.CopyTo(parameters, 0);
            new ThreadContext();
            throw new CBIOSException(0x80000020);
        }

        public virtual void Add(RequestParameter item)
        {
            this._parameters.Add(item);
        }

        public virtual void Clear()
        {
            this._parameters.Clear();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Contains(RequestParameter item) => 
            this._parameters.Contains(item);

        public virtual void CopyTo(RequestParameter[] array, int arrayIndex)
        {
            this._parameters.CopyTo(array, arrayIndex);
        }

        public virtual int Count =>
            this._parameters.Count;

        /// <summary>
        /// Always false: Add, Remove and Clear always act on the list.
        /// </summary>
        public virtual bool IsReadOnly
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get => 
                false;
        }

        /// <summary>
        /// Removes only the first matching reference and returns false when the item is absent.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Remove(RequestParameter item) => 
            this._parameters.Remove(item);

        public virtual IEnumerator<RequestParameter> GetEnumerator() => 
            this._parameters.GetEnumerator();

        /// <summary>
        /// The non-generic enumerator forwards to the generic one, so both walk the list in
        /// insertion order.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator() => 
            this.GetEnumerator();

        private delegate byte[] MakeRequestCoreDeleg(ThreadContext tc, BoxInfo box, IRequestBaseParameters baseParams, string UPW, RequestParameter[] @params);
    }
}
