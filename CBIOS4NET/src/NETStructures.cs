using System;

namespace CBIOS4NET
{
    /// <summary>
    ///     Class represents description of client to management server connection 
    /// </summary>
    public sealed class NETCBIOSConnectionInfo 
    {
	    // Handle of CBOS structure that represents the connection
        uint _dwHandle;

	    // Cryptobox to which to connection is associated
        uint _dwBoxName;

	    // Application to which the session is associated
        ushort _wAppID;

        // is licence belonging to this session is locked by specific computer
        bool _isLicenceLocked;

        // Timeout before connection will be closed while no activity has
        // been issued and no keep alive messages received
        UInt32 _timeout;

        // Computer name that is connected
        string _userComputerName;

        // Application file name
        string _userAppFileName;


        /// <summary>
        /// Only code inside this assembly creates instances. Every value is fixed here and exposed
        /// read-only, so an instance is a snapshot of the session as it was when read.
        /// </summary>
        internal NETCBIOSConnectionInfo(
	        uint dwHandle,
	        uint dwBoxName,
	        ushort wAppID,
            bool isLicenceLocked,
	        UInt32 timeout,
            string userComputerName,
            string userAppFileName)
	    {
            this._dwHandle = dwHandle;
            this._dwBoxName = dwBoxName;
            this._wAppID = wAppID;
            this._isLicenceLocked = isLicenceLocked;
            this._timeout = timeout;
            this._userComputerName = userComputerName;
            this._userAppFileName = userAppFileName;
	    }

        public uint Handle 
        { 
            get { return _dwHandle; }
        }
        public uint BoxName 
        { 
            get { return _dwBoxName; }
        }
        public ushort AppId 
        { 
            get { return _wAppID; }
        }
        public bool IsLicenceLocked 
        { 
            get { return _isLicenceLocked; } 
        }
        public UInt32 Timeout 
        { 
            get { return _timeout; } 
        }
        public string UserComputerName 
        { 
            get { return _userComputerName; }
        }
        public string UserAppFileName 
        { 
            get { return _userAppFileName; }
        }        
    };


    /// <summary>
    ///     Packet receive scan rate and supervision timeout.
    /// </summary>
    public sealed class NETCBIOSKeepAliveParams
    {
        // Internal timer resolution, from 20 to 500 ms.
        uint _scanRateMSec;

        // Timeout.
        private int _timeoutSec;

        /// <summary>
        /// Both values are stored unchanged. Unlike the connection info, both properties are
        /// settable, so an instance can be edited before being passed on.
        /// </summary>
        public NETCBIOSKeepAliveParams(uint scanRateMSec, int timeoutSec)
        {
            this._scanRateMSec = scanRateMSec;
            this._timeoutSec = timeoutSec;
        }

        /// <summary>
        /// Expected range is 20 to 500 ms, as the field comment says.
        /// </summary>
        public uint ScanRateMSec 
        { 
            get { return _scanRateMSec; } 
            set { _scanRateMSec = value; } 
        }
        public int TimeoutSec 
        { 
            get { return _timeoutSec; } 
            set { _timeoutSec = value; } 
        }
    };

}
