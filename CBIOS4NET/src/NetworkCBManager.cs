/*
 * Manages cryptoboxes reached through a remote server and does every native CBIOS call on the
 * thread owned by one ThreadContext. Each public member first checks InvokeRequired and, if
 * needed, sends itself to that thread with tc.Invoke through one of the private delegate types,
 * then returns. Connect stores the server and port, and each open helper passes them to
 * ConnectCore before opening the box. The constructor creates the context and starts CBIOS.
 * Dispose unregisters the instance, runs Close (disconnect, then CBIOS_Finish) and disposes the
 * context last.
 */
using System;
using System.Runtime.ExceptionServices;

namespace CBIOS4NET
{
	/// <summary>
	/// Cryptobox manager that is used to manage remote devices / service
	/// </summary>
    public partial class NetworkCBManager : CryptoboxManager
    {
        /// <summary>
        /// The single thread context for all native calls of this manager. It is created in the
        /// constructor and disposed only in Dispose, after Close has used it.
        /// </summary>
        internal ThreadContext _tc;

	    /// <summary>
	    /// Set only after a successful Connect and read by the open helpers; before any Connect it
	    /// holds the defaults, null and 0.
	    /// </summary>
	    internal string _server;        // contains a temporary Server name if connected to a server
	    internal ushort _port;          // contains a temporary Port if connected to a server

        private bool _isConnected;
        private bool _startuped;
        

        /// <summary>
        /// Runs CBIOS_Startup on the context thread; when called from another thread it forwards
        /// itself with no arguments and returns.
        /// </summary>
        private void InitManager()
        {
            if (_tc.InvokeRequired)
            {
                object[] args = new object[0];
                _tc.Invoke(new __tc_Init_deleg(this.InitManager), args);
                return;
            }

            uint ret = Module1.CBIOS_Startup();
            // Set before the result is checked, so Close will call CBIOS_Finish even when this
            // startup reported ERR_ILLEGAL.
            _startuped = true;
			if ((CBIOSErr) ret == CBIOSErr.ERR_ILLEGAL)
            {
                throw new CBIOSException((UInt32)CBIOSErr.ERR_ILLEGAL);
            }
        }

        #region Internal members 
        private delegate void __tc_OpenByName_dwBoxName_wAppID_deleg(ThreadContext tc, UInt32 dwBoxName, UInt16 wAppID);
        /// <summary>
        /// After forwarding if needed, verifies startup, connects again to the remembered server
        /// and port, then opens the box by name; the native open comes only after ConnectCore.
        /// </summary>
        internal override sealed void OpenByNameCore(ThreadContext tc, UInt32 dwBoxName, UInt16 wAppID)
        {
            if (tc.InvokeRequired)
            {
                object[] args = new object[3];
                args[0] = tc;
                args[1] = dwBoxName;
                args[2] = wAppID;
                tc.Invoke(new __tc_OpenByName_dwBoxName_wAppID_deleg(this.OpenByNameCore), args);
                return;
            }
            
            CBIOSException.Verify(Module1.CBIOS_Startup());
            
            ConnectCore(_server,_port);

            CBIOSException.Verify(Module1.CBIOS_OpenByName(dwBoxName,wAppID));
        }

        private delegate void __tc_OpenByID_wAppID_deleg(ThreadContext tc, ushort wAppID);
        /// <summary>
        /// Same sequence as OpenByNameCore, ending with CBIOS_OpenByApp for the first box with
        /// wAppID.
        /// </summary>
        internal override sealed void OpenByIDCore(ThreadContext tc, ushort wAppID)
        {
            if (tc.InvokeRequired)
            {
                object[] args = new object[2];
                args[0] = tc;
                args[1] = wAppID;
                tc.Invoke(new __tc_OpenByID_wAppID_deleg(this.OpenByIDCore), args);
                return;
            }

            CBIOSException.Verify(Module1.CBIOS_Startup());

            ConnectCore(this._server, this._port);

            CBIOSException.Verify(Module1.CBIOS_OpenByApp(wAppID));
        }

        private delegate void __tc_OpenByIndex_iBoxIndex_wAppID_deleg(ThreadContext tc, Int32 iBoxIndex, UInt16 wAppID);
        /// <summary>
        /// Same sequence, ending with CBIOS_OpenByIndex for the given index.
        /// </summary>
        internal override sealed void OpenByIndexCore(ThreadContext tc, Int32 iBoxIndex, UInt16 wAppID)
        {
            if (tc.InvokeRequired)
            {
                object[] args = new object[3];
                args[0] = tc;
                args[1] = iBoxIndex;
                args[2] = wAppID;
                tc.Invoke(new __tc_OpenByIndex_iBoxIndex_wAppID_deleg(this.OpenByIndexCore), args);
                return;
            }

            CBIOSException.Verify(Module1.CBIOS_Startup());

            ConnectCore(this._server, this._port);

            CBIOSException.Verify(Module1.CBIOS_OpenByIndex(iBoxIndex, wAppID));
        }
		#endregion

		/// <summary>
		/// A default constructor.
		/// </summary>
        public NetworkCBManager()
            : base()
        {
            // Stays false until every step has succeeded; otherwise the finally block runs the
            // base dispose path before the exception leaves the constructor.
            bool created = false;

            try
            {
                this._tc = new ThreadContext();
                this._isConnected = false;
                InitManager();
                // The manager disposes _tc itself in Dispose, so the context's own finalizer is
                // suppressed.
                GC.SuppressFinalize(this._tc);

                // Registration happens only after startup succeeded and is undone in Dispose
                // before Close.
                CriticalFinalizerHeap.Register(this);
                created = true;
            }
            finally
            {
                if (!created)
                {
                    base.Dispose(true);
                }
            }
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            // Both branches do the same work and differ only in the flag passed to the base class.
            // _tc is disposed after Close, because Close may still forward itself onto that
            // context.
            if (disposing)
            {
                try
                {
                    if (this._tc != null)
                    {
                        CriticalFinalizerHeap.Unregister(this);
                        this.Close();
                        this._tc.Dispose();
                    }
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    if (this._tc != null)
                    {
                        CriticalFinalizerHeap.Unregister(this);
                        this.Close();
                        this._tc.Dispose();
                    }
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }

		#region Overridden methods				
		/// <summary>
		/// Overridden ScanBoxes to support remote connections 
		/// </summary>
		/// <returns>Returns connected open boxes</returns>
        public override BoxHandle[] ScanBoxes()
        {
            int Index;

            // Forwards and returns the array built on the context thread.
            if (this._tc.InvokeRequired)
            {
                object[] args = new object[0];
                return (BoxHandle[])this._tc.Invoke(new __tc_ScanBoxes_deleg(this.ScanBoxes), args);
            }

            int boxes = Module1.CBIOS_ScanBoxes();
            // A native result of -1 is the failure signal; 0 yields an empty array.
            if (boxes == -1)
            {
                throw new CBIOSException((UInt32)CBIOSErr.ERR_ILLEGAL);
            }

            BoxHandle[] box = new BoxHandle[boxes];

            // Handles get 1-based indices: with 3 boxes, slots 0, 1 and 2 hold handles 1, 2 and 3.
            for (Index = 1; Index <= boxes; Index++)
            {
                BoxHandle ptr = new BoxHandle(Index, this);
                box[Index - 1] = ptr;
            }

            return box;
        }
	#endregion

		/// <summary>
		/// Sets a TCP port to be used for remote PC scanning.
		/// </summary>
		public ushort ScanPort
        {
            // Write-only; when forwarded, the lambda calls this setter again on the context
            // thread, where the native call is verified.
            set
            {
                if (this._tc.InvokeRequired)
                {
                    object[] args = new object[1];
                    args[0] = value;
                    this._tc.Invoke(new __tc_ScanPortSet_deleg(port => this.ScanPort = port), args);
                    return;
                }

                CBIOSException.Verify(Module1.CBIOS_SetScanPort(value));
            }
        }


		/// <summary>
		/// Is the network connection still active.
		/// </summary>																																															   
        public bool IsConnected
        {
            // Reflects only Connect and Disconnect calls on this instance; it is not refreshed
            // from the network.
            get { return this._isConnected; }
        }

		/// <summary>
		/// Establish a TCP connection to a remote machine. 
		/// </summary>
		/// <param name="server"> Server name</param>
		/// <param name="port"> TCP port number</param>
        public void Connect(string server, ushort port)
        {
            // The order is startup, ConnectCore, notification registration, and then the stored
            // state. If any step throws, _server, _port and IsConnected keep their previous
            // values.
            if (this._tc.InvokeRequired)
            {
                object[] args = new object[2];
                args[0] = server;
                args[1] = port;
                this._tc.Invoke(new ConnectCoreDeleg(this.Connect), args);

                return;
            }

            CBIOSException.Verify(Module1.CBIOS_Startup());

            ConnectCore(server, port);
            this.RegisterNotifications();

            this._server = server;
            this._port = port;

            this._isConnected = true;
        }

		/// <summary>
		/// Disconnects a remote connection
		/// </summary>
        public void Disconnect()
        {
            if (this._tc.InvokeRequired)
            {
                object[] args = new object[0];
                this._tc.Invoke(new __tc_Disconnect_deleg(this.Disconnect), args);
                return;
            }

            // Notifications are unregistered before the native disconnect; IsConnected is cleared
            // only after CBIOS_Disconnect is verified.
            UnregisterNotifications();
            CBIOSException.Verify(Module1.CBIOS_Disconnect());

            this._isConnected = false;
        }


		/// <summary>
		/// Searches for cryptobox servers on the sub network. 
		/// </summary>
		/// <param name="dwScanTimeMs"> How long time to scan</param>
		/// <returns> An array of found servers.</returns>
        public ServerInfo[] ScanNetwork(Int32 dwScanTimeMs)
        {
            Int32 i, NumServers;
            int pos;

            if (this._tc.InvokeRequired)
            {
                object[] args = new object[1];
                args[0] = dwScanTimeMs;
                return (ServerInfo[])this._tc.Invoke(new __tc_ScanNetwork_deleg(this.ScanNetwork), args);
            }

            // Servers are numbered from 1: with 2 servers, slots 0 and 1 hold ServerInfo(1) and
            // ServerInfo(2). The if guard makes the do-while act as a while loop, so 0 servers
            // gives an empty array.
            NumServers = Module1.CBIOS_ScanNetwork((UInt32)dwScanTimeMs);
            ServerInfo[] server = new ServerInfo[NumServers];

            i = 0;
            if (i < NumServers)
            {
                do
                {
                    pos = i + 1;
                    server[i] = new ServerInfo(pos);
                    i = pos;
                }
                while (i < NumServers);
            }

            return server;
        }

        /// <summary>
        /// Close a connection to remote server. After the call the objects generates by server will throw exceptions upon access. 
        /// </summary>
        public override void Close()
        {
            if (this._tc.InvokeRequired)
            {
                object[] args = new object[0];
                this._tc.Invoke(new __tc_Close_deleg(this.Close), args);
                return;
            }
            
            // Clearing the flag first makes later calls, such as Dispose after an explicit Close,
            // do nothing.
            if (_startuped)
            {
                _startuped = false;

                try
                {
                    // Errors from Disconnect are swallowed, for example when no connection was
                    // made, so CBIOS_Finish still runs.
                    this.Disconnect();
                }
                catch (Exception)
                {
                }

                Module1.CBIOS_Finish();
            }
        }

        /// <summary>
        /// Delegate types for forwarding calls through _tc.Invoke; each signature must match the
        /// member it wraps, because arguments are passed as an object array in parameter order.
        /// </summary>
        private delegate void ConnectCoreDeleg(string server, ushort port);
        private delegate bool __tc_CheckServerPasswd_deleg(byte[] srvPass);
        private delegate void __tc_Close_deleg();
        private delegate void __tc_Disconnect_deleg();
        private delegate int __tc_GetConnTimeout_deleg(byte[] srvPass);
        private delegate NETCBIOSKeepAliveParams __tc_GetKeepAliveParams_deleg(byte[] srvPass);
        private delegate NETCBIOSConnectionInfo[] __tc_GetSessionList_deleg();
        private delegate void __tc_Init_deleg();
        private delegate void __tc_OpenByLabel_label_wAppID_deleg(ThreadContext tc, byte[] label, ushort wAppID);
        private delegate void __tc_RestartServer_deleg(byte[] srvPass);
        private delegate BoxHandle[] __tc_ScanBoxes_deleg();
        private delegate ServerInfo[] __tc_ScanNetwork_deleg(int dwScanTimeMs);
        private delegate ushort __tc_ScanPortGet_deleg();
        private delegate void __tc_ScanPortSet_deleg(ushort value);
        private delegate void __tc_SetConnTimeout_deleg(int lTimeoutSec, byte[] srvPass);
        private delegate void __tc_SetKeepAliveParams_deleg(NETCBIOSKeepAliveParams @params, byte[] srvPass);
        private delegate void __tc_SetPort_deleg(ushort port, byte[] srvPass);
        private delegate void __tc_SetServerPasswd_deleg(byte[] oldPass, byte[] newPass);
        private delegate void __tc_StopServer_deleg(byte[] srvPass);
    }
}
