using System;
using System.Text;
using System.Runtime.ConstrainedExecution;
using System.Runtime.ExceptionServices;

namespace CBIOS4NET
{
	/// <summary>
	/// Provides basic cryptobox managing operations.
	/// </summary>
	/// <remarks>
	/// This class provides basic cryptobox opening operations that is used by derived classes.  
	/// </remarks>
    public abstract partial class CryptoboxManager : CriticalFinalizerObject, IDisposable
    {
		/// <summary>
		/// Destructor calls protected Dispose method
		/// </summary>
		~CryptoboxManager() 
		{
			// The finalizer passes false. Derived classes still close native state on that path.
			Dispose(false);
		}

        /// <summary>
        /// Holds CryptoboxEvent subscriptions. Changes are made under _notifyLock.
        /// </summary>
        private CBIOSNotifyEventHandler _NotifyHandler;
        private CBIOSNotifyEventHandler _NotifyHandler2;
        private Object                  _notifyLock;

		/// <summary>
		///  Closes any resources (such as svc daemon connection) Cryptobox opened via manager class has.
		///  After calling this methods all cryptobox operating methods will throw exceptions (lack of network connection or manager is closed).
		/// </summary>
        public abstract void Close();

        // Internal members 
        internal abstract void OpenByNameCore(ThreadContext tc, UInt32 dwBoxName, UInt16 wAppID);
        /// <summary>
        /// The Core methods perform the native open on the given ThreadContext. The public Open
        /// methods create that context and own it.
        /// </summary>
        internal abstract void OpenByIDCore(ThreadContext tc, UInt16 wAppID);
        internal abstract void OpenByIndexCore(ThreadContext tc, int iBoxIndex, UInt16 wAppID);
        internal abstract void OpenByLabelCore(ThreadContext tc, byte[] label, UInt16 wAppID);

        /// <summary>
        ///     Default constructor.
        /// 
        ///     Creates the instance of manager class.
        /// </summary>
        public CryptoboxManager()
        {
            // One lock per instance, so subscriptions on different managers do not contend.
            this._notifyLock = new Object();
        }



		/// <summary>
		///  Scan cryptoboxes physically connected to local computer or to connected cryptobox server.
		/// </summary>
		/// <returns> An array of connected boxes. Not null, the number of elements to returned array can be resolved from Count property.</returns>
        public virtual BoxHandle[] ScanBoxes()
        {
            int Index;

            // -1 signals an error. Any other count gives an array of that length, empty when it is
            // zero.
            int boxes = Module1.CBIOS_ScanBoxes();
            if (boxes == -1)
            {
                throw new CBIOSException((UInt32)CBIOSErr.ERR_ILLEGAL);
            }

            BoxHandle[] box = new BoxHandle[boxes];

            // Native box indices are 1-based. For 3 boxes, slots 0, 1 and 2 hold indices 1, 2 and
            // 3.
            for (Index = 1; Index <= boxes; Index++)
            {
                box[Index - 1] = new BoxHandle(Index, this);
            }

            return box;
        }

        // Notification package

		/// <summary>
		/// Raised when a cryptobox notification is received.
		/// </summary>
        public virtual event CBIOSNotifyEventHandler CryptoboxEvent
        {
            add
            {
                lock (_notifyLock)
                {
                    // Combine with a null field returns value alone, so the first add needs no
                    // special case. Removing the last handler leaves null.
                    _NotifyHandler = (CBIOSNotifyEventHandler)
                        System.Delegate.Combine(_NotifyHandler, value); 
                }
            }
            remove
            {
                lock (_notifyLock)
                {
                    _NotifyHandler = (CBIOSNotifyEventHandler)
                        System.Delegate.Remove(_NotifyHandler, value);
                }
            }
        }

		/// <summary>
		/// Open the first cryptobox in the list having a given AppId to be open by this application.
		/// </summary>
		/// <param name="wAppID"> Application ID associated with the box being opened.</param>
		/// <returns>
		///  Returns an instance of a Cryptobox class that represents the connectec cryptobox. 
		/// </returns>
        public Cryptobox OpenByAppId(UInt16 wAppID)
        {
            Cryptobox box = null;
            // Each open gets its own ThreadContext. On success the box takes it over; on any
            // failure it is disposed and the exception is rethrown.
            ThreadContext tc = new ThreadContext();
            try
            {
                this.OpenByIDCore(tc, wAppID);
                
                // Index 0 is passed whichever way the box was opened.
                box = CreateOpenedBoxInstance(tc, 0, wAppID);
                // Finalization is suppressed only after the box exists, so a failure while
                // creating the box still disposes the context in the catch block.
                GC.SuppressFinalize(tc);
            }
            catch (Exception)
            {
                if (tc != null)
                {
                    tc.Dispose();
                }

                throw;
            }
            return box;
        }

		/// <summary>
		/// Open the cryptobox having a physical index in the list of cryptoboxes to be open with a auspecified application id.
		/// </summary>
		/// <param name="iBoxIndex"> Physical index in box list. First index is 0.</param>
		/// <param name="wAppID"> Application ID associated with the box being opened.</param>
		/// <returns>
		///  Returns an instance of a Cryptobox class that represents the connectec cryptobox. 
		/// </returns>
        public Cryptobox OpenByIndex(int iBoxIndex, UInt16 wAppID)
        {
            Cryptobox box = null;
            ThreadContext tc = new ThreadContext();
            try
            {
                this.OpenByIndexCore(tc, iBoxIndex, wAppID);
                
                box = CreateOpenedBoxInstance(tc, 0, wAppID);
                GC.SuppressFinalize(tc);
            }
            catch (Exception)
            {
                if (tc != null)
                {
                    tc.Dispose();
                }

                throw;
            }

            return box;
        }

		/// <summary>
		/// Open the cryptobox having a physical index in the list of cryptoboxes to be open with AppId = 0 (to get access to e.g. internal memory)
		/// </summary>
		/// <param name="iBoxIndex"> Physical index in box list. First index is 0.</param>
		/// <returns>
		///  Returns an instance of a Cryptobox class that represents the connectec cryptobox. 
		/// </returns>
        public Cryptobox OpenByIndex(int iBoxIndex)
        {
            return OpenByIndex(iBoxIndex, 0);
        }

		/// <summary>
		/// Open the cryptobox having a physical label (serial number) to be open with a specified application id. 
		/// </summary>
		/// <param name="label"> A serial number (as ASCII string) of cryptobox </param>
		/// <param name="wAppID"> Application ID associated with the box being opened.</param>
		/// <returns>
		///  Returns an instance of a Cryptobox class that represents the connectec cryptobox. 
		/// </returns>
        public Cryptobox OpenByLabel(byte[] label, UInt16 wAppID)
        {
            Cryptobox box = null;
            ThreadContext tc = new ThreadContext();
            try
            {
                this.OpenByLabelCore(tc, label, wAppID);
                
                box = CreateOpenedBoxInstance(tc, 0, wAppID);
                GC.SuppressFinalize(tc);
            }
            catch (Exception)
            {
                if (tc != null)
                {
                    tc.Dispose();
                }

                throw;
            }
            return box;
        }


		/// <summary>
		/// Open the cryptobox having a physical label (serial number) to be open with a specified application id. 
		/// </summary>
		/// <param name="label"> A serial number (as an ASCII string) of cryptobox. </param>
		/// <param name="wAppID"> Application ID associated with the box being opened.</param>
		/// <returns>
		///  Returns an instance of a Cryptobox class that represents the connectec cryptobox. 
		/// </returns>
        public Cryptobox OpenByLabel(string label, UInt16 wAppID)
        {
            // Encoding.ASCII turns characters outside ASCII into '?', and a null string throws
            // ArgumentNullException.
            return OpenByLabel(Encoding.ASCII.GetBytes(label), wAppID);
        }


		/// <summary>
		/// Open the cryptobox having a physical label (serial number) to be open with a AppId = 0. 
		/// </summary>
		/// <param name="label"> A serial number (as an ASCII string) of cryptobox. </param>
		/// <returns>
		///  Returns an instance of a Cryptobox class that represents the connectec cryptobox. 
		/// </returns>
        public Cryptobox OpenByLabel(byte[] label)
        {
            return OpenByLabel(label, 0);
        }

        /// <summary>
        /// Open the cryptobox having a physical label (serial number) to be open with a AppId = 0. 
        /// </summary>
        /// <param name="label"> A serial number (as an ASCII string) of cryptobox. </param>
        /// <returns>
        ///  Returns an instance of a Cryptobox class that represents the connectec cryptobox. 
        /// </returns>
        public Cryptobox OpenByLabel(string label)
        {
            return OpenByLabel(label, 0);
        }


		/// <summary>
		/// Open the cryptobox having a specific boxname to be open with a specified application id. 
		/// </summary>
		/// <param name="dwBoxName"> Boxname of of cryptobox </param>
		/// <param name="wAppID"> Application ID associated with the box being opened.</param>
		/// <returns>
		///  Returns an instance of a Cryptobox class that represents the connectec cryptobox. 
		/// </returns>
        public Cryptobox OpenByName(Int32 dwBoxName, UInt16 wAppID)
        {
            Cryptobox box = null;
            ThreadContext tc = new ThreadContext();
            try
            {
                // The signed box name is reinterpreted bit for bit, so -1 becomes 4294967295.
                this.OpenByNameCore(tc, (UInt32)dwBoxName, wAppID);
                
                box = CreateOpenedBoxInstance(tc, 0, wAppID);
                GC.SuppressFinalize(tc);
            }
            catch (Exception)
            {
                if (tc != null)
                {
                    tc.Dispose();
                }

                throw;
            }

            return box;
        }

		/// <summary>
		/// Open the cryptobox having a specific boxname to be open with a specified application id. 
		/// </summary>
		/// <param name="dwBoxName"> Boxname of of cryptobox </param>
		/// <returns>
		///  Returns an instance of a Cryptobox class that represents the connectec cryptobox. 
		/// </returns>
        public Cryptobox OpenByName(Int32 dwBoxName)
        {
            return OpenByName(dwBoxName, 0);
        }


        internal delegate Cryptobox CreateOpenedBoxInstanceDeleg(
            ThreadContext _tc, UInt32 Index, UInt16 wAppID);

        /// <summary>
        ///     Handles CBIOS events.
		/// 
		///     Invokes the event handlers assigned to CryptoboxEvent.
        /// </summary>
        /// <param name="e"> CBIOSNotifyEventArgs object that holds details of the event.</param>
        internal void OnNotify(CBIOSNotifyEventArgs e)
        {
            // Does nothing when no one has subscribed to CryptoboxEvent.
            if (_NotifyHandler != null)
            {
                _NotifyHandler(e);
            }
        }

        #region Disposing
        private void CleanUp(bool disposing)
        {
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
            // The base part holds nothing to release, and CleanUp is empty. Overrides do the real
            // work and call this last.
            if (disposing)
            {
                CleanUp(true);
            }
            else
            {
                CleanUp(false);
            }
        }

        public void Dispose()
        {
            // Suppressing finalization after Dispose(true) keeps the finalizer from running
            // Dispose(false) again.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
