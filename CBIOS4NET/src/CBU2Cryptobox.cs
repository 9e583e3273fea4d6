/*
 * Exposes locking of CBU2 RSA and AES keys on a cryptobox, with each call passed to a native
 * Module1 function and its status handed to CBIOSException.Verify. When _tc reports
 * InvokeRequired, the public method re-issues itself through _tc.Invoke with a matching private
 * delegate. On re-entry, InvokeRequired is checked again, and the native call is made only on the
 * branch where it is false. ServerInfo is a read-only view over a server name, a scan port and a
 * box count.
 */
namespace CBIOS4NET
{
    using CBIOS4NET.RFP;
    using System.Resources;
    using System.Runtime.ExceptionServices;
    using System.Security;
    using System.Security.Cryptography;
    using System.Windows.Forms;

    public class CBU2Cryptobox : Cryptobox
    {
        /// <summary>
        /// Both constructors only forward to Cryptobox; the first also passes wAppID on.
        /// </summary>
        internal CBU2Cryptobox(int index, ushort wAppID) : base(index, wAppID)
        {
        }

        internal CBU2Cryptobox(int index) : base(index)
        {
        }

        /// <summary>
        /// The key index is boxed into the object array that Invoke expects, and the delegate
        /// points back at this same method. The native lock therefore runs exactly once, on
        /// whichever pass finds InvokeRequired false.
        /// </summary>
        public void LockKeyRSA(uint dwKeyIndex)
        {
            if (this._tc.InvokeRequired)
            {
                this._tc.Invoke(new __tc_LockKeyRSA_deleg(this.LockKeyRSA), new object[] { dwKeyIndex });
            }
            else
            {
                CBIOSException.Verify(Module1.CBIOS_CBU2_LockKeyRSA(dwKeyIndex));
            }
        }

        /// <summary>
        /// Same re-dispatch pattern as LockKeyRSA, calling the AES lock function instead.
        /// </summary>
        public void LockKeyAES(uint dwKeyIndex)
        {
            if (this._tc.InvokeRequired)
            {
                this._tc.Invoke(new __tc_LockKeyAES_deleg(this.LockKeyAES), new object[] { dwKeyIndex });
            }
            else
            {
                CBIOSException.Verify(Module1.CBIOS_CBU2_LockKeyAES(dwKeyIndex));
            }
        }

        private delegate byte[] __tc_CBU2_CryptAES_deleg(uint dwKeyIndex, CBU2AESKeyMode mode, byte[] IV, byte[] data);

        private delegate byte[] __tc_CBU2_DecryptRSA_deleg(uint dwKeyIndex, CBU2RSAKeyMode mode, byte[] data);

        private delegate byte[] __tc_CBU2_EncryptRSA_deleg(uint dwKeyIndex, CBU2RSAKeyMode mode, byte[] data);

        private delegate void __tc_CBU2_SetKeyAES_deleg(uint dwKeyIndex, CBU2AESKey pAESKey, CBU2AESKeyInfo pAESKeyInfo);

        private delegate void __tc_CBU2_SetKeyRSA_deleg(uint dwKeyIndex, CBU2RSAKey pRSAKeyPair, CBU2RSAKeyInfo pRSAKeyInfo);

        private delegate CBU2AESKeyInfo __tc_GetKeyInfoAES_deleg(uint dwKeyIndex);

        private delegate CBU2RSAKeyInfo __tc_GetKeyInfoRSA_deleg(uint dwKeyIndex);

        /// <summary>
        /// Signature used by LockKeyAES to hand itself to _tc.Invoke.
        /// </summary>
        private delegate void __tc_LockKeyAES_deleg(uint dwKeyIndex);

        /// <summary>
        /// Signature used by LockKeyRSA to hand itself to _tc.Invoke.
        /// </summary>
        private delegate void __tc_LockKeyRSA_deleg(uint dwKeyIndex);

        private delegate void __tc_SetKeyInfoAES_deleg(uint dwKeyIndex, CBU2AESKeyInfo pAESKeyInfo);

        private delegate void __tc_SetKeyInfoRSA_deleg(uint dwKeyIndex, CBU2RSAKeyInfo pRSAKeyInfo);
    }

    public partial class ServerInfo
    {
        /// <summary>
        /// Backing fields for the read-only properties below; none of them is assigned in this part
        /// of the class.
        /// </summary>
        private string _name;
        private ushort _ScanPort;
        private int _boxCount;

        public virtual string Name =>
            this._name;

        public virtual ushort ScanPort =>
            this._ScanPort;

        public virtual int BoxCount =>
            this._boxCount;
    }
}
