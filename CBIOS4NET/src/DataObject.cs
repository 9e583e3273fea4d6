using System;
namespace CBIOS4NET
{	
    /// <summary>
    /// Abstract class for all dataobjects.
    /// </summary>
    public abstract class DataObject : IDisposable
    {

        /// <summary>
        /// Location of the object in box memory, stored as given.
        /// </summary>
        internal RAM _ram;
        internal UInt32 _handle;
        internal UInt32 _offset;
        /// <summary>
        /// Zero when the four-argument constructor is used.
        /// </summary>
        internal UInt32 _flags;

        internal DataObjectType _type;
        internal string _name;
        /// <summary>
        /// Null until the object is attached to a box; IsConnected reports exactly that.
        /// </summary>
        internal ThreadContext _tc;

        /// <summary>
        /// Constructs a <b>DataObject</b> with <b>flags</b> param
        /// </summary>
        /// <param name="handle">Data Object handle</param>
        /// <param name="ram">RAM in which DO resides.</param>
        /// <param name="type">Data object type.</param>
        /// <param name="offset">Byte offset to the first byte in the Ram segment.</param>
        /// <param name="flags">Dataobject flags</param>
        public DataObject(UInt32 handle, RAM ram, DataObjectType type, UInt32 offset, UInt32 flags)
        {
            // Fields are stored without checks against the segment size.
            _flags = flags;
            _handle = handle;
            _ram = ram;
            _type = type;
            _offset = offset;
        }

        /// <summary>
        /// Constructs a <b>DataObject</b>
        /// </summary>
        /// <param name="handle">Data Object handle</param>
        /// <param name="ram">RAM in which DO resides.</param>
        /// <param name="type">Data object type.</param>
        /// <param name="offset">Byte offset to the first byte in the Ram segment.</param>
        public DataObject(UInt32 handle, RAM ram, DataObjectType type, UInt32 offset)
        {
            _flags = 0;
            _handle = handle;
            _ram = ram;
            _type = type;
            _offset = offset;
        }

        /// <summary>
        /// Gets the <b>DataObject</b> name.
        /// </summary>
        public virtual String Name
        {
            get
            {
                return _name;
            }
            set
            {
                // A connected object also gives its name to its reference in the box.
                _name = value;
                if (_tc != null && value != null)
                    DOCall.SetName(this, value);
            }
        }

        /// <summary>
        /// Gets the <b>DataObject</b> handle
        /// </summary>
        public virtual UInt32 Handle
        {
            get
            {
                return _handle;
            }
        }

        /// <summary>
        /// Gets the <b>DataObject</b> type 
        /// </summary>
        public virtual DataObjectType Type
        {
            get
            {
                return _type;
            }
        }

        /// <summary>
        /// Returns true when the dataobject is connected to a cryptobox;
        /// otherwise false. 
        /// </summary>
        public virtual bool IsConnected
        {
            get
            {
                // Only attachment to a worker context is checked, not whether the box is still
                // open.
                return _tc != null;
            }
        }




        #region IDisposable Members

        /// <summary>
        /// Frees managed or unmanaged resources.
        /// </summary>
        /// <param name="disposing">true - frees managed and unmanaged resources; otherwise false. </param>
        protected virtual void Dispose(Boolean disposing)
        {

            // There are no unmanaged resources, so the finalizer path has nothing to do.
            if (disposing)
            {
                this.ReleaseResources();
            }
        }

        private void ReleaseResources()
        {
        }

        /// <summary>
        /// Releases all resources used by the data object. 
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        private delegate uint __tc_GetOffset_deleg();
        private delegate RAM __tc_GetRamNumber_deleg();
        private delegate void __tc_SetName_deleg(string value);
        private delegate void __tc_SetOffset_deleg(uint value);
        private delegate void __tc_SetRamNumber_deleg(RAM value);
    }
}
