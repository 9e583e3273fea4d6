/*
 * Manages cryptoboxes attached to the local machine by calling the native CBIOS layer in Module1
 * directly. The constructor starts CBIOS, and Close finishes it once, guarded by _startuped;
 * Dispose in both modes goes through Close. Notification handlers live in static fields, so every
 * instance's CryptoboxEvent feeds one shared CBIOSNotify list. The first subscriber creates a
 * StartupNotifyHandler, and removing the last one disposes it. Each open helper either forwards
 * itself to the ThreadContext's thread or, once there, starts CBIOS again and opens the box.
 */
using System;
using System.Runtime.ExceptionServices;

namespace CBIOS4NET
{
	/// <summary>
	/// Cryptobox manager that is used to manage cryptobox devices connected to local machine
	/// </summary>
    public partial class LocalCBManager : CryptoboxManager
    {
        /// <summary>
        /// True from a successful CBIOS_Startup in the constructor until the first Close, so
        /// CBIOS_Finish runs at most once per instance.
        /// </summary>
        private bool _startuped;

        #region Static members 
        /// <summary>
        /// Static, so these handlers are shared by all LocalCBManager instances; add and remove
        /// change them only while holding notifyLock.
        /// </summary>
        private static CBIOSNotifyEventHandler CBIOSNotifyHandler = null;
        private static StartupNotifyHandler    startupNotifyHandler = null;
        private static Object        notifyLock = new Object();
        #endregion

        // Constructors/destructor
        public LocalCBManager() : base()
        {
            // Stays false if startup throws, so the finally block runs the base dispose path
            // before the exception leaves the constructor.
            bool created = false;

            try
            {
                // Only ERR_ILLEGAL counts as failure here; any other return code lets construction
                // go on.
                if(Module1.CBIOS_Startup() == (UInt32)CBIOSErr.ERR_ILLEGAL)
                {
                    throw new CBIOSException((UInt32)CBIOSErr.ERR_ILLEGAL);
                }

                _startuped = true;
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
            // Both branches call Close first and reach the base Dispose through finally, so the
            // base step runs even if CBIOS_Finish throws; they differ only in the flag passed on.
            if (disposing)
            {
                try
                {
                    Close();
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
                    Close();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }

        // Overridden class members
        public override void Close()
        {
            // The flag is cleared before CBIOS_Finish, so a second call, such as Dispose after an
            // explicit Close, does nothing.
            if (_startuped)
            {
                _startuped = false;
                Module1.CBIOS_Finish();
            }
        }

        // Class members 
		
		/// <summary>
		///  Internal CBIOS notification handling
		/// </summary>
		/// <param name="e">event sending object data</param>
        internal static void OnCBIOSNotify(CBIOSNotifyEventArgs e)
        {
            if (CBIOSNotifyHandler != null)
            {
                CBIOSNotifyHandler(e);
            }
        }

        #region Overridden class members 
		
		/// <summary>
		/// Handles CBIOS notifications produced from all CBIOS subsystems interacting with cryptoboxes and licences
		/// </summary>
		/// <remarks>
		/// Assigning the first handler starts the notification support. When the last handler is removed the notification support is shut down. 
		/// </remarks>
        public static event CBIOSNotifyEventHandler CBIOSNotify
        {
            add
            {
                lock (notifyLock)
                {
                    // The first subscription creates the handler that starts notification support;
                    // later adds reuse it.
                    if (startupNotifyHandler == null)
                    {
                        startupNotifyHandler = new StartupNotifyHandler();
                    }
                    CBIOSNotifyHandler += value;
                }
            }
            remove
            {
                lock (notifyLock)
                {
                    CBIOSNotifyHandler -= value;
                    // Removing the last delegate leaves the field null, which is the signal to
                    // shut notification support down.
                    if (CBIOSNotifyHandler == null)
                    {
                        if (startupNotifyHandler != null) 
                        {
                            // The field is cleared before Dispose, so even if Dispose throws, the
                            // next add builds a fresh handler instead of keeping a disposed one.
                            StartupNotifyHandler close_handler = startupNotifyHandler;
                            startupNotifyHandler = null;
                            close_handler.Dispose();
                        }
                    }
               }
            }
        }

        /// <summary>
        /// Redirects instance subscriptions to the static event, so a handler added through any
        /// instance is called for every notification passed to OnCBIOSNotify.
        /// </summary>
        public override event CBIOSNotifyEventHandler CryptoboxEvent
        {
            add { LocalCBManager.CBIOSNotify += value; }
            remove { LocalCBManager.CBIOSNotify -= value; }
        }
#endregion

		/// <summary>
		/// Checks whether a box is locked by another application
		/// </summary>
		/// <param name="iBoxIndex"> Index of the connected box to check</param>
		/// <returns>True is locked, false if not</returns>
        public bool IsBoxLocked(Int32 iBoxIndex)
        {
            // Any non-zero native result means locked; zero means not locked.
            return (Module1.CBIOS_IsBoxLockedByOthersI(iBoxIndex) != 0 ? true : false);
        }

        
        #region  Internal/private members

        private delegate void __tc_OpenByName_dwBoxName_wAppID_deleg(ThreadContext tc, UInt32 dwBoxName, UInt16 wAppID);
        /// <summary>
        /// Off the ThreadContext's thread, the same call is sent again through tc.Invoke, with
        /// arguments listed in the delegate's parameter order, and the caller's copy returns. On
        /// the right thread, CBIOS_Startup is verified before the box is opened by name.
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

            CBIOSException.Verify(Module1.CBIOS_OpenByName(dwBoxName, wAppID));
        }

        private delegate void __tc_OpenByID_wAppID_deleg(ThreadContext tc, UInt16 wAppID);
        /// <summary>
        /// Same forwarding pattern as OpenByNameCore; once on the context thread, it starts CBIOS
        /// and opens the first box for wAppID.
        /// </summary>
        internal override sealed void OpenByIDCore(ThreadContext tc, UInt16 wAppID)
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

            CBIOSException.Verify(Module1.CBIOS_OpenByApp(wAppID));
        }

        private delegate void __tc_OpenByIndex_iBoxIndex_wAppID_deleg(ThreadContext tc, Int32 iBoxIndex, UInt16 wAppID);
        /// <summary>
        /// Same forwarding pattern; the index goes unchanged to CBIOS_OpenByIndex after startup is
        /// verified.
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

            CBIOSException.Verify(Module1.CBIOS_OpenByIndex(iBoxIndex, wAppID));
        }

        private delegate void __tc_OpenByLabel_label_wAppID_deleg(ThreadContext tc, byte[] label, UInt16 wAppID);
		#endregion
    }
}
