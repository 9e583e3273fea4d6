using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Runtime.ConstrainedExecution;
using System.Runtime.ExceptionServices;
namespace CBIOS4NET
{
    /// <summary>
    /// Encapsulates the netwrok applications licences.
    /// </summary>
    public class AppLicences
    {
        /// <summary>
        /// Stored as UInt32 with no upper bound check.
        /// </summary>
        UInt32 _netLic;
        UInt32 _locLic;

        /// <summary>
        /// Initializes an instance of the AppLicences class with a specified number of licences.
        /// </summary>
        /// <param name="localLicences">The number of local licences.</param>
        /// <param name="netLicences">The number of network licences.</param>
        public AppLicences(UInt32 localLicences, UInt32 netLicences)
        {
            _locLic = localLicences;
            _netLic = netLicences;
        }

        /// <summary>
        /// Network licences field.
        /// </summary>
        public virtual UInt32 NetLicences
        {
            get
            {
                return _netLic;
            }
            set
            {
                _netLic = value;
            }
        }

        /// <summary>
        /// Local licences field.
        /// </summary>
        public virtual UInt32 LocalLicences
        {
            get
            {
                return _locLic;
            }
            set
            {
                _locLic = value;
            }
        }

    }

    /// <summary>
    /// Encapsulates the netwrok per-rule applications licences.
    /// </summary>
    public struct RuleAppLicences
    {
        /// <summary>
        /// Byte fields limit per-rule counts to 0 through 255.
        /// </summary>
        byte _netLic;
        byte _ruleId;

        /// <summary>
        /// Initializes an instance of the AppLicences class with a specified number of licences.
        /// </summary>
        /// <param name="ruleId">The id of a licence rule.</param>
        /// <param name="netLicences">The number of network licences.</param>
        public RuleAppLicences(byte ruleId, byte netLicences)
        {
            _ruleId = ruleId;
            _netLic = netLicences;
        }

        /// <summary>
        /// Network licences rule id field.
        /// </summary>
        public byte RuleId
        {
            get
            {
                return _ruleId;
            }
            set
            {
                _ruleId = value;
            }
        }

        /// <summary>
        /// Network licences field.
        /// </summary>
        public byte NetLicences
        {
            get
            {
                return _netLic;
            }
            set
            {
                _netLic = value;
            }
        }

    }

    /// <summary>
    /// Represents a DataBox or a NetCryptobox.
    /// </summary>
    public partial class Cryptobox : BoxInfo, IDisposable
    {

        /// <summary>
        /// Cleared by Close so the native teardown runs at most once.
        /// </summary>
        bool _startuped;
        internal UInt16 _wAppID;
        internal int _index;
        internal bool _loggedIn;

        /// <summary>
        /// Constructs a <b>Cryptobox</b>
        /// </summary>
        /// <param name="index">Cryptobox index</param>
        /// <param name="wAppID">Application ID</param>
        internal Cryptobox(int index, UInt16 wAppID)
        {
            _startuped = true;
            _index = index;
            _wAppID = wAppID;
            _loggedIn = false;
        }

        /// <summary>
        /// Constructs a <b>Cryptobox</b>
        /// </summary>
        /// <param name="index">Cryptobox index</param>
        internal Cryptobox(int index)
        {
            _startuped = true;
            _index = index;
            _wAppID = 0;
            _loggedIn = false;
        }


        ~Cryptobox()
        {
            Dispose(false);
        }

        /// <summary>
        /// Gets the value indicating whether this Cryptobox has read only permissions
        /// </summary>
        public virtual bool ReadOnly
        {
            // Opening with app ID 0 gives read-only access.
            get { return _wAppID == 0; }
        }

        #region Cryptobox Members


        /// <summary>
        /// Gets the application label
        /// </summary>
        public new virtual byte[] Label
        {
            get
            {
                return base.Label;
            }
        }

        /// <summary>
        /// Checks the DataBox that was just connected over a network, can be used in a LAN environment.
        /// </summary>
        /// <returns></returns>
        public bool CheckBox()
        {
            if (_tc.InvokeRequired)
                return (bool)_tc.Invoke(new __tc_CheckBox_deleg(CheckBox), new object[] { });

            // Native 0 means the box answered; any other code is returned as false and not thrown.
            return native_CBIOS_CheckBox() == 0 ? true : false;
        }

        /// <summary>
        /// Reads the data from internal RAM that is located physically on the Databox.
        /// </summary>
        /// <param name="ram">RAM number in which to read data.</param>
        /// <param name="offset">Byte offset to the first byte to read.</param>
        /// <remarks>In a case of <see cref="CryptoboxLoginType.AppLogin">App login</see>, prefix of DO with title P data will be automatically added to every dataobject 
        /// handle (offset) specified. Not available in a case of rule-based login. In a case of protectedram feature, 
        /// automatically replaces defined offset value with DO index.  Not available for FM chipsets.  Supported for 
        /// deprecated databoxes.</remarks>
        /// <returns>Fills the data from the RAM.</returns>
        /// <exception cref="System.ArgumentException">Thrown when attempts to retrieve an amount of data exceeds the end of the segment.</exception>
        /// <exception cref="CBIOS4NET.CBIOSException">Thrown when reading of the internal RAM segment fails, </exception>
        public byte[] ReadRAM(RAM ram, int offset, int size)
        {
            // A null password is passed to the password overload.
            return ReadRAM(ram, offset, size, (string)null);
        }


        /// <summary>
        /// Writes the data to internal RAM segment.
        /// </summary>
        /// <param name="ram">RAM number to which to write data.</param>
        /// <param name="data">Data to write.</param>
        /// <param name="offset">Byte offset to the memory to which to write.</param>
        /// <remarks>In a case of <see cref="CryptoboxLoginType.AppLogin">App login</see>, prefix of DO with title P data will be automatically added to every dataobject 
        /// handle (offset) specified. Not available in a case of rule-based login. In a case of protectedram feature, 
        /// automatically replaces defined offset value with DO index.  Not available for FM chipsets.  Supported for 
        /// deprecated databoxes.</remarks>
        /// <exception cref="System.ArgumentException">Thrown when attempts to set an amount of data exceeds 
        /// the end of the segment.</exception>
        /// <exception cref="CBIOS4NET.CBIOSException">Thrown when writing of the internal RAM segment failed. </exception>
        public void WriteRAM(RAM ram, byte[] data, int offset)
        {
            WriteRAM(ram, data, offset, (string)null);
        }


        /// <summary>
        /// Locks Databox. Checks if the DataBox is being used by other app. If it is, returns .. 
        /// </summary>
        public bool Lock()
        {
            if (_tc.InvokeRequired)
                return (bool)_tc.Invoke(new __tc_Lock_deleg(Lock), new object[] { });


            // The result of this unlock is ignored, so Lock also works when the box was not
            // locked.
            native_CBIOS_UnlockBox();

            // Returns false instead of throwing when the box is held by another user.
            return native_CBIOS_LockBox() == 0;
        }

        /// <summary>
        /// Releases a previously locked Databox.
        /// </summary>
        public void Unlock()
        {
            if (_tc.InvokeRequired)
            {
                _tc.Invoke(new __tc_Unlock_deleg(Unlock), new object[] { });
                return;
            }
            CBIOSException.Verify(native_CBIOS_UnlockBox());
        }

        /// <summary>
        /// Logs out from application.
        /// </summary>
        public void Logout()
        {
            if (_tc.InvokeRequired)
            {
                _tc.Invoke(new __tc_Logout_deleg(Logout), new object[] { });
                return;
            }
            CBIOSException.Verify(native_CBIOS_Logout());
            // Cleared only after a successful logout, so Close still logs out if Verify threw.
            this._loggedIn = false;
        }

        /// <summary>
        /// Locks the current license of a netowrk application.
        /// </summary>
        /// <exception cref="CBIOS4NET.CBIOSException">Thrown when licence is locked by another client or when no application 'context' was set.</exception>         
        public void LockLicence()
        {
            if (_tc.InvokeRequired)
            {
                _tc.Invoke(new __tc_LockLicence_deleg(LockLicence), new object[] { });
                return;
            }

            CBIOSException.Verify(native_CBIOS_LockLicence());
        }

        /// <summary>
        /// Releases a previously locked current license of a netowrk application.
        /// </summary>
        /// <exception cref="CBIOS4NET.CBIOSException">Thrown when licence is locked by another client or when no application 'context' was set.</exception>         
        public void UnlockLicence()
        {
            if (_tc.InvokeRequired)
            {
                _tc.Invoke(new __tc_UnlockLicence_deleg(UnlockLicence), new object[] { });
                return;
            }

            CBIOSException.Verify(native_CBIOS_ReleaseLicence());
        }

        /// <summary>
        /// Gets the amount of data to be passed to Rand.
        /// </summary>
        /// <param name="keyBits">Number of bits in the RSA key.</param>
        /// <returns>The amount of data to be passed to Rand.</returns>
        public static UInt32 GetRandomPoolSize(UInt32 keyBits)
        {
            // number of 32 bit pieces in modulus + 1 pad dword
            // times size of dword.
            return (((keyBits + 31) >> 5) + 1) * 4;
        }

        #endregion

        /// <summary>
        /// Closes the DataBox. The GC calls this method automaticaly.
        /// </summary>
        public void Close()
        {
            if (_tc.InvokeRequired)
            {
                _tc.Invoke(new __tc_Close_deleg(Close), new object[] { });
                return;
            }

            // The teardown order is logout, close, disconnect, finish; native results are ignored
            // here so teardown continues.
            if (_startuped)
            {
                _startuped = false;
                if (_loggedIn)
                    native_CBIOS_Logout();
                native_CBIOS_Close();
                native_CBIOS_Disconnect();
                native_CBIOS_Finish();

            }
        }



        #region IDisposable Members

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(Boolean disposing)
        {

            if (disposing)
            {
                if (null != _tc)
                {
                    // Unregister before closing so the critical finalizer heap does not close this
                    // box a second time.
                    CriticalFinalizerHeap.Unregister(this);
                    // Close must run before the worker is disposed, because it marshals onto that
                    // worker.
                    Close();
                    ((IDisposable)_tc).Dispose();
                }
            }
            else
            {
                // The finalizer path does the same teardown, since the native session would
                // otherwise stay open.
                if (null != _tc)
                {
                    CriticalFinalizerHeap.Unregister(this);
                    Close();
                    ((IDisposable)_tc).Dispose();
                }
            }
        }

        /// <summary>
        /// Releases all resources used by the Cryptobox. 
        /// </summary>
        public void Dispose()
        {

            Dispose(true);
            GC.SuppressFinalize(this);

        }
	#endregion

        private delegate RuleAppLicences __tc_CheckAppLicences_deleg();
        private delegate AppLicences __tc_CheckApplicationLicences_deleg();
        private delegate bool __tc_CheckBox_deleg();
        private delegate void __tc_Close_deleg();
        private delegate byte[] __tc_CryptFixed_deleg(byte[] data);
        private delegate byte[] __tc_CryptPrivate_deleg(byte[] data);
        private delegate byte[] __tc_CryptSession_deleg(byte[] data);
        private delegate RuleAppLicences __tc_GetAppLicences_deleg();
        private delegate AppLicences __tc_GetApplicationLicences_deleg();
        private delegate void __tc_LockLicence_deleg();
        private delegate bool __tc_Lock_deleg();
        private delegate bool __tc_LoginByte_deleg(CryptoboxLoginType Type, byte[] password);
        private delegate bool __tc_Login_deleg(CryptoboxLoginType Type, string password);
        private delegate void __tc_Logout_deleg();
        private delegate byte[] __tc_RSADecryptByte_deleg(RAM keyMemory, uint keyOffset, byte[] data, byte[] password);
        private delegate byte[] __tc_RSADecryptInternalByte_deleg(RSAKeyType type, byte[] data, byte[] password);
        private delegate byte[] __tc_RSADecryptInternal_deleg(RSAKeyType type, byte[] data, string password);
        private delegate byte[] __tc_RSADecrypt_deleg(RAM keyMemory, uint keyOffset, byte[] data, string password);
        private delegate byte[] __tc_RSAEncryptByte_deleg(RAM keyMemory, uint keyOffset, byte[] data, byte[] password);
        private delegate byte[] __tc_RSAEncryptInternalByte_deleg(RSAKeyType type, byte[] data, byte[] password);
        private delegate byte[] __tc_RSAEncryptInternal_deleg(RSAKeyType type, byte[] data, string password);
        private delegate byte[] __tc_RSAEncrypt_deleg(RAM keyMemory, uint keyOffset, byte[] data, string password);
        private delegate void __tc_RSAGenerateKeyPairByte_deleg(RAM publicKeyMemory, uint publicKeyOffset, RAM privateKeyMemory, uint privateKeyOffset, ushort bits, byte[] randomPool, byte[] password);
        private delegate void __tc_RSAGenerateKeyPair_deleg(RAM publicKeyMemory, uint publicKeyOffset, RAM privateKeyMemory, uint privateKeyOffset, ushort bits, byte[] randomPool, string password);
        private delegate RSAPrivateKey __tc_RSAGetPrivateKeyByte_deleg(RAM keyMemory, uint keyOffset, byte[] password);
        private delegate RSAPrivateKey __tc_RSAGetPrivateKey_deleg(RAM keyMemory, uint keyOffset, string password);
        private delegate RSAPublicKey __tc_RSAGetPublicKeyByte_deleg(RAM keyMemory, uint keyOffset, byte[] password);
        private delegate RSAPublicKey __tc_RSAGetPublicKey_deleg(RAM keyMemory, uint keyOffset, string password);
        private delegate void __tc_RSASetPrivateKeyByte_deleg(RAM keyMemory, uint keyOffset, RSAPrivateKey key, byte[] password);
        private delegate void __tc_RSASetPrivateKey_deleg(RAM keyMemory, uint keyOffset, RSAPrivateKey key, string password);
        private delegate void __tc_RSASetPublicKeyByte_deleg(RAM keyMemory, uint keyOffset, RSAPublicKey key, byte[] password);
        private delegate void __tc_RSASetPublicKey_deleg(RAM keyMemory, uint keyOffset, RSAPublicKey key, string password);
        private delegate byte[] __tc_Rand_deleg(uint length);
        private delegate byte[] __tc_ReadRAMByte_deleg(RAM ram, int offset, int size, byte[] password);
        private delegate byte[] __tc_ReadRAM_deleg(RAM ram, int offset, int size, string password);
        private delegate void __tc_SetAppLicences_deleg(byte licenses, byte[] password);
        private delegate void __tc_SetApplicationLicencesByte_deleg(AppLicences licenses, byte[] password);
        private delegate void __tc_SetApplicationLicences_deleg(AppLicences licenses, string password);
        private delegate void __tc_SetKeyPrivateByte_deleg(RijndaelCryptKey key, byte[] password);
        private delegate void __tc_SetKeyPrivate_deleg(RijndaelCryptKey key, string password);
        private delegate void __tc_SetKeySession_deleg(RijndaelCryptKey key);
        private delegate void __tc_SetLabel_deleg(byte[] value);
        private delegate bool __tc_SetPasswordByte_deleg(CryptoboxLoginType Type, byte[] oldPassword, byte[] newPassword);
        private delegate bool __tc_SetPassword_deleg(CryptoboxLoginType Type, string oldPassword, string newPassword);
        private delegate void __tc_SetRuleAppLicences_deleg(RuleAppLicences licenses, byte[] password);
        private delegate void __tc_UnlockLicence_deleg();
        private delegate void __tc_Unlock_deleg();
        private delegate void __tc_WriteRAMByte_deleg(RAM ram, byte[] data, int offset, byte[] password);
        private delegate void __tc_WriteRAM_deleg(RAM ram, byte[] data, int offset, string password);
}

}
