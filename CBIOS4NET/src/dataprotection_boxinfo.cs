using System;
using System.Runtime.ConstrainedExecution;
namespace CBIOS4NET
{
    /// <summary>
    /// Represent the version of the DataBox
    /// </summary>
    public class BoxVersion
    {
        /// <summary>
        /// Minor part of the firmware version; HiVersion is the major part.
        /// </summary>
        int _lowVer;
        int _hiVer;


        internal BoxVersion(int hiVersion, int lowVersion)
        {
            _hiVer = hiVersion;
            _lowVer = lowVersion;
        }

        /// <summary>
        /// High DataBox version
        /// </summary>
        public int HiVersion
        {
            get
            {
                return _hiVer;
            }
        }

        /// <summary>
        /// Low DataBox version
        /// </summary>
        public int LowVersion
        {
            get
            {
                return _lowVer;
            }
        }

        /// <summary>
        /// DataBox version
        /// </summary>
        public string Version
        {
            get
            {
                // Formats as major.minor, e.g. hi 2 and low 15 give "2.15".
                return String.Format("{0:d}.{1:d}", _hiVer, _lowVer);
            }
        }

        /// <summary>
        /// Makes a string from the version
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return Version;
        }
    }

    /// <summary>
    /// Represent the internal ram size of the DataBox
    /// </summary>
    public class BoxRAMSize
    {
        int _ram;
        int _ram1;
        int _ram2;
        int _ram3;
        int _ram4;
        int _ram5;

        internal BoxRAMSize(int ram, int ram1, int ram2, int ram3, int ram4, int ram5)
        {
            _ram = ram;
            _ram1 = ram1;
            _ram2 = ram2;
            _ram3 = ram3;
            _ram4 = ram4;
            _ram5 = ram5;
        }
        /// <summary>
        /// Overload for boxes that report only three segments; RAM4 and RAM5 then read 0.
        /// </summary>
        internal BoxRAMSize(int ram, int ram1, int ram2, int ram3)
        {
            _ram = ram;
            _ram1 = ram1;
            _ram2 = ram2;
            _ram3 = ram3;
            _ram5 = 0;
            _ram4 = 0;
        }

        /// <summary>
        /// Total internal RAM in bytes
        /// </summary>
        public virtual int RAMSize
        {
            get
            {
                return _ram;
            }
        }

        /// <summary>
        /// Segment1 size in bytes
        /// </summary>
        public virtual int RAM1
        {
            get { return _ram1; }
        }

        /// <summary>
        /// Segment2 size in bytes
        /// </summary>
        public virtual int RAM2
        {
            get { return _ram2; }
        }

        /// <summary>
        /// Segment3 size in bytes
        /// </summary>
        public virtual int RAM3
        {
            get { return _ram3; }
        }

        // Segment4 size in bytes
        public virtual int RAM4
        {
            get
            {
                return _ram4;
            }
        }

        // Segment5 size in bytes
        public virtual int RAM5
        {
            get
            {
                return _ram5;
            }
        }

    }


    public partial class BoxInfo : CriticalFinalizerObject
    {
        /// <summary>
        /// Worker context that all native calls for this box are marshalled onto.
        /// </summary>
        internal ThreadContext _tc;
        protected BoxTypeInfo _type;
        protected ushort _wCBIOS;
        protected int _dwDeveloperID;
        protected int _dwBoxName;
        protected BoxLoginInfo _bLogin;
        protected BoxModelInfo _dwModel;
        protected bool mpiEnabled;
        protected bool _appPolicy;
        protected BoxRAMSize _memSize;
        protected byte[] _label;
        protected BoxVersion _boxVersion;
        /// <summary>
        /// False until GetInfo fills the cached fields; every property below loads them lazily on
        /// first read.
        /// </summary>
        protected bool _gotInfo;
        protected byte[] _serialNum;


        internal BoxInfo()
        {
            _gotInfo = false;
        }

        /// <summary>
        /// Indicates the <b>DataProtectionBox</b> type 
        /// </summary>
        public virtual BoxTypeInfo BoxType
        {
            get
            {
                // The first read of any property triggers GetInfo; after that the cached value is
                // returned.
                if (!_gotInfo)
                    GetInfo();
                return _type;
            }

        }
        /// <summary>
        /// Indicates the <b>DataProtectionBox</b> version 
        /// </summary>
        public virtual BoxVersion FirmwareVersion
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return _boxVersion;
            }

        }
        /// <summary>
        /// Gets the internal RAM size
        /// </summary>
        public virtual BoxRAMSize MemorySize
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return _memSize;

            }
        }
        /// <summary>
        /// Gets the application label
        /// </summary>
        public virtual byte[] Label
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return _label;
            }
        }
        /// <summary>
        /// Shows if the application policy is adopted
        /// </summary>
        public virtual bool AppPolicy
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return _appPolicy;
            }
        }
        /// <summary>
        /// Gets the developer ID
        /// </summary>
        public virtual int DeveloperID
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return _dwDeveloperID;
            }
        }
        /// <summary>
        /// Gets the CBIOS version
        /// </summary>
        public virtual ushort CBIOSVersion
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return _wCBIOS;
            }
        }
        /// <summary>
        /// Shows if the DataBox is an MPI
        /// </summary>
        public virtual bool IsMPI
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return mpiEnabled;
            }

        }

        /// <summary>
        /// Gets the DataBox name
        /// </summary>
        public virtual int BoxName
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return _dwBoxName;

            }
        }

        /// <summary>
        /// Gets databox login information
        /// </summary>
        public virtual BoxLoginInfo LoginInfo
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return _bLogin;

            }
        }

        /// <summary>
        /// Gets databox model information
        /// </summary>
        public virtual BoxModelInfo ModelInfo
        {
            get
            {
                if (!_gotInfo)
                    GetInfo();
                return _dwModel;
            }
        }


        /// <summary>
        /// Gets Databox lock status
        /// </summary>
        public virtual bool IsLocked
        {
            get
            {
                // Re-enter through the worker so the native lock query runs on that thread.
                if (_tc.InvokeRequired)
                    return (bool)_tc.Invoke(new __tc_GetIsLocked_deleg(delegate
                                                                               {
                                                                                   return IsLocked;
                                                                               }), new object[] { });

                // Any non-zero native result means another user holds the lock.
                return native_CBIOS_IsBoxLockedByOthers() == 0? false: true;

            }
        }

        private delegate string __tc_GetCbmVolumePath_deleg();
        private delegate void __tc_GetInfo_deleg();
        private delegate bool __tc_GetIsLocked_deleg();
        private delegate byte[] __tc_GetSerialNum_deleg();

    }

    /// <summary>
    /// Represents the DataBox instance
    /// </summary>
    public partial class BoxHandle : BoxInfo
    {

        internal String _server;
        internal UInt16 _port;
        internal CryptoboxManager _cbManager;
        int _index;
        int _dwApp;


        /// <summary>
        /// Makes an unopened handle: no server, port 0, and info loaded lazily.
        /// </summary>
        internal BoxHandle(int index, CryptoboxManager manager)
        {
            _gotInfo = false;
            _index = index;
            _server = String.Empty;
            _port = 0;
            this._cbManager = manager;
        }


        /// <summary>
        /// Gets Databox lock status
        /// </summary>
        public override bool IsLocked
        {
            get
            {
                // Queries by index without opening the box, so it does not go through a worker.
                return native_CBIOS_IsBoxLockedByOthersI(_index) == 0? false: true;
            }
        }

        /// <summary>
        /// Gets DataBox index 
        /// </summary>
        public virtual int Index
        {
            get
            {
                return _index;
            }
        }

        /// <summary>
        /// Opens the DataBox
        /// </summary>
        /// <returns>returns an instance of a Cryptobox</returns>
        public Cryptobox Open()
        {
            // App ID 0 opens the box without an application; Cryptobox.ReadOnly is true for that
            // ID.
            return Open(0);
        }

        /// <summary>
        /// Opens the DataBox
        /// </summary>
        /// <param name="wAppID">Application ID</param>
        /// <returns>returns an instance of a Cryptobox</returns>
        public Cryptobox Open(UInt16 wAppID)
        {
            // Each opened box gets its own worker thread, which also owns the native session
            // state.
            ThreadContext tc = new ThreadContext();
            OpenCore(tc, wAppID);
            return CryptoboxManager.CreateOpenedBoxInstance(tc, (UInt32)Index, wAppID);
        }

        void OpenCore(ThreadContext tc, UInt16 wAppID)
        {
            if (tc.InvokeRequired)
            {
                // The startup and open calls must run on the new box's worker so later calls find
                // that session.
                tc.Invoke(new __tc_OpenCore_tc_wAppID_deleg(OpenCore), new object[] { tc, wAppID });
                return;
            }

			// Startup must succeed before any connect or open call.
			CBIOSException.Verify(native_CBIOS_Startup());
			
			NetworkCBManager network=_cbManager as NetworkCBManager;

			// For a connected network manager, the server connection is made on this worker before
			// opening.
			if(null!=network && network.IsConnected)
			{
				NetworkCBManager.ConnectCore(network._server,network._port);
			}
			// Throws CBIOSException if opening fails.
			CBIOSException.Verify(native_CBIOS_OpenByIndex(Index,wAppID));
		}

        private delegate AppInfo[] __tc_GetApplications_deleg();
        private delegate string __tc_GetCbmVolumePath_deleg();
        private delegate void __tc_GetInfo_deleg();
        private delegate byte[] __tc_GetSerialNum_deleg();
        private delegate void __tc_OpenCore_tc_wAppID_deleg(ThreadContext tc, UInt16 wAppID);

    }
}
