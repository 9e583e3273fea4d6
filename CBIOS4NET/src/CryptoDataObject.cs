/*
 * Adds signature helpers and password-based operations on top of DataObject. Unlimited, Inc and
 * Set build a data array, choose an action id and funnel into Run. Run re-enters itself through
 * _tc.Invoke when InvokeRequired is set, and otherwise calls the handle-first Run overload with
 * this object's handle. String passwords pass through Helper.GetASCIIBytes and so arrive
 * zero-terminated, while string values sent as data use plain ASCII bytes. CryptoDataObjectAppCRC
 * exposes Set and Verify publicly over these protected members.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Runtime.ExceptionServices;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
using System.Security.Cryptography;

namespace CBIOS4NET {
	public abstract partial class CryptoDataObject : DataObject {
		/// <summary>
		/// Named delegate types for _tc.Invoke: a method group must be cast to a concrete delegate
		/// type, as Run does with __tc_Run_deleg.
		/// </summary>
		private delegate void __tc_Clear_deleg(Byte[] password);
		private delegate void __tc_Dec_deleg(UInt32 value, Byte[] password);
		private delegate bool __tc_Verify_deleg(Byte[] data, Byte[] password);
		private delegate void __tc_Run_deleg(int actionId, int dwParameter, Byte[] data, Byte[] signature, Byte[] password);


		// Methods
		public CryptoDataObject(uint handle, RAM ram, DataObjectType type, uint offset) : base(handle, ram, type, offset) {
		}

		public CryptoDataObject(uint handle, RAM ram, DataObjectType type, uint offset, uint flags) : base(handle, ram, type, offset, flags) {
		}

		/// <summary>
		/// Each overload converts its value to bytes and forwards it with the same box number and
		/// key. No value gives an empty array, and a string gives its ASCII bytes with no
		/// terminator. A UInt32 gives BitConverter's four bytes in machine order, so 1 becomes 01
		/// 00 00 00 on a little-endian machine.
		/// </summary>
		public static Byte[] CreateSignature(int boxName, RSAParameters rsaKeyPair) {
			return CryptoDataObject.CreateSignature(new byte[0], boxName, rsaKeyPair);
		}

		public static Byte[] CreateSignature(String value, int boxName, RSAParameters rsaKeyPair) {
			return CryptoDataObject.CreateSignature(Encoding.ASCII.GetBytes(value), boxName, rsaKeyPair);
		}

		public static Byte[] CreateSignature(UInt32 value, int boxName, RSAParameters rsaKeyPair) {
			return CryptoDataObject.CreateSignature(BitConverter.GetBytes(value), boxName, rsaKeyPair);
		}

		private protected void Run(int actionId, Byte[] data, Byte[] signature, Byte[] password) {
			this.Run(actionId, 0, data, signature, password);
		}

		private protected void Run(int actionId, int dwParameter, Byte[] data, Byte[] signature, Byte[] password) {
			if (this._tc.InvokeRequired) {
				this._tc.Invoke((__tc_Run_deleg) this.Run, new object[] { actionId, dwParameter, data, signature, password });
			} else {
				Run((int) this._handle, actionId, dwParameter, data, signature, password);
			}
		}

		private protected void Unlimited(Byte[] signature, String password) {
			byte[] passwordBytes = Helper.GetASCIIBytes(password);
			byte[] data = new byte[0];
			// Action 0x11 always sends empty data; only the signature and password vary.
			this.Run(0x11, 0, data, signature, passwordBytes);
		}

		private protected void Unlimited(Byte[] signature, Byte[] password) {
			byte[] data = new byte[0];
			this.Run(0x11, 0, data, signature, password);
		}

		private protected void Clear(String password) {
			this.Clear(Helper.GetASCIIBytes(password));
		}

		private protected void Inc(UInt32 value, Byte[] signature, String password) {
			byte[] passwordBytes = Helper.GetASCIIBytes(password);
			byte[] data = BitConverter.GetBytes(value);
			// Every Inc overload uses action 2 and sends the amount as four BitConverter bytes;
			// the overloads without a value send 1.
			this.Run(2, 0, data, signature, passwordBytes);
		}

		private protected void Inc(UInt32 value, Byte[] signature, Byte[] password) {
			byte[] data = BitConverter.GetBytes(value);
			this.Run(2, 0, data, signature, password);
		}

		private protected void Inc(Byte[] signature, String password) {
			byte[] passwordBytes = Helper.GetASCIIBytes(password);
			byte[] data = BitConverter.GetBytes((UInt32) 1);
			this.Run(2, 0, data, signature, passwordBytes);
		}

		private protected void Inc(Byte[] signature, Byte[] password) {
			byte[] data = BitConverter.GetBytes((UInt32) 1);
			this.Run(2, 0, data, signature, password);
		}

		private protected void Dec(UInt32 value, String password) {
			this.Dec(value, Helper.GetASCIIBytes(password));
		}

		private protected void Dec(String password) {
			byte[] passwordBytes = Helper.GetASCIIBytes(password);
			// Without a value the amount passed on is 1.
			this.Dec((UInt32) 1, passwordBytes);
		}

		private protected void Dec(Byte[] password) {
			this.Dec((UInt32) 1, password);
		}

		private protected bool Verify(String password) {
			byte[] passwordBytes = Helper.GetASCIIBytes(password);
			byte[] data = new byte[0];
			return this.Verify(data, passwordBytes);
		}

		private protected bool Verify(Byte[] password) {
			byte[] data = new byte[0];
			return this.Verify(data, password);
		}

		/// <summary>
		/// Unlike Helper.GetASCIIBytes this adds no zero byte, so "ab" stays two bytes.
		/// </summary>
		private protected static Byte[] GetByteArray(String value) {
			return Encoding.ASCII.GetBytes(value);
		}
	}

	public class CryptoDataObjectAppCRC : CryptoDataObject, IDOVerifiable {
		public CryptoDataObjectAppCRC(uint handle, RAM ram, uint offset) : base(handle, ram, DataObjectType.CDOAppCRC, offset) {
		}

		[HandleProcessCorruptedStateExceptions()]
		protected override void Dispose(bool disposing) {
			// Both branches hand the same disposing flag to the base class.
			if (disposing) {
				base.Dispose(true);
				return;
			}
			base.Dispose(false);
		}

		public void Set(String value, Byte[] signature) {
			byte[] data = CryptoDataObject.GetByteArray(value);
			// Action 1, with a null password in this overload.
			this.Run(1, data, signature, null);
		}

		public void Set(String value, Byte[] signature, Byte[] password) {
			byte[] data = CryptoDataObject.GetByteArray(value);
			this.Run(1, data, signature, password);
		}

		public virtual bool Verify(String password) {
			return base.Verify(password);
		}

		public virtual bool Verify(Byte[] password) {
			return base.Verify(password);
		}

		public virtual bool Verify() {
			// The cast selects the Byte[] overload; a bare null would match both Verify(String)
			// and Verify(Byte[]) and would not compile.
			return this.Verify((byte[]) null);
		}
	}
}
