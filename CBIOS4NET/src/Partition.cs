/*
 * A DataObject collection that is also an AppInfo. While the partition is disconnected, Add,
 * Remove and Clear touch only the managed list. While it is connected, they also create or delete
 * native references through Module1, Add and Remove set or clear the item's _tc, and each
 * re-enters itself through _tc.Invoke when InvokeRequired is set. Disconnect zeroes the AppInfo
 * fields and clears the native references. Disposal and finalization disconnect only a connected
 * partition whose _tc is non-null and IsValid.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;
using System.Xml.Schema;
using System.Security.Cryptography;

namespace CBIOS4NET {
	public partial class Partition : AppInfo, ICollection<DataObject>, IDisposable {
		private delegate bool __tc_Connect_deleg(Cryptobox box);
		private delegate UInt32 __tc_GetTransactionMark_deleg();
		private delegate void __tc_Load_deleg(Byte[] source);
		private delegate byte[] __tc_Save_deleg();
		private delegate void __tc_Disconnect_deleg();
		private delegate void __tc_SetTransactionMark_deleg(UInt32 value);
		private delegate void __tc_Add_deleg(DataObject item);
		private delegate bool __tc_Remove_deleg(DataObject item);
		private delegate void __tc_Clear_deleg();


		// Methods
		public Partition() : base(0, 0, 0, 0) {
			this._isConnected = false;
			this._DOList = new List<DataObject>();
		}

		~Partition() {
			this.Dispose(false);
		}

		// Properties
		public bool IsConnected {
			get {
				return this._isConnected;
			}
		}

		public UInt32 TransactionMark {
			set {
				if (this._tc.InvokeRequired) {
					// The lambda re-enters this setter with the same value, so the native call is
					// made from within Invoke.
					this._tc.Invoke((__tc_SetTransactionMark_deleg)(v => this.TransactionMark = v), new object[] { value });
				} else {
					CBIOSException.Verify(Module1.CBIOS_SetTransactionMark(value));
				}
			}
		}

		public DataObject this[string name] {
			get {
				// Linear scan comparing _name with ordinal string equality; with duplicate names
				// the first one wins, and no match throws KeyNotFoundException.
				for (int index = 0; index < this._DOList.Count; index++) {
					if (this._DOList[index]._name == name) {
						return this._DOList[index];
					}
				}
				throw new KeyNotFoundException();
			}
		}

		public DataObject this[int index] {
			get {
				return this._DOList[index];
			}
		}

		// Methods
		public void Disconnect() {
			if (this._tc.InvokeRequired) {
				this._tc.Invoke((__tc_Disconnect_deleg)(this.Disconnect), new object[0]);
			} else {
				this._appId = 0;
				this._ram1 = 0;
				this._ram2 = 0;
				this._ram3 = 0;
				// Native references are cleared, but _DOList keeps its items.
				CBIOSException.Verify(Module1.TEOS_DoClearReferences());
				this._isConnected = false;
			}
		}

		public virtual int Count {
			get {
				return this._DOList.Count;
			}
		}

		public virtual bool IsReadOnly {
			get {
				return this._isConnected;
			}
		}

		public virtual void Add(DataObject item) {
			if (this._isConnected) {
				if (this._tc.InvokeRequired) {
					this._tc.Invoke((__tc_Add_deleg)(this.Add), new object[] { item });
					// Returning here matters: the re-entered call has already added the item, so
					// falling through would add it twice.
					return;
				}
				item._tc = this._tc;
				this.CreateRef(item);
			}
			this._DOList.Add(item);
		}

		public virtual void Clear() {
			if (this._isConnected) {
				if (this._tc.InvokeRequired) {
					this._tc.Invoke((__tc_Clear_deleg)(this.Clear), new object[0]);
					return;
				}
				CBIOSException.Verify(Module1.TEOS_DoClearReferences());
			}
			this._DOList.Clear();
		}

		public virtual bool Contains(DataObject item) {
			return this._DOList.Contains(item);
		}

		public virtual void CopyTo(DataObject[] array, int arrayIndex) {
			this._DOList.CopyTo(array, arrayIndex);
		}

		public virtual bool Remove(DataObject item) {
			if (this._isConnected) {
				if (this._tc.InvokeRequired) {
					return (bool) this._tc.Invoke((__tc_Remove_deleg)(this.Remove), new object[] { item });
				}
				// The native delete is tried before list membership is checked. A nonzero status
				// returns false and leaves the item, and its _tc, in place.
				if (Module1.TEOS_DoDeleteReference(item._handle) != 0) {
					return false;
				}
				item._tc = (ThreadContext)null;
			}
			return this._DOList.Remove(item);
		}

		public virtual IEnumerator<DataObject> GetEnumerator() {
			return this._DOList.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator() {
			return this.GetEnumerator();
		}

		private void CreateRef(DataObject item) {
			CBIOSException.Verify(Module1.TEOS_DoCreateReference(item._handle, (UInt32) ((int) item._type), (UInt32) ((int) item._ram), item._offset, item._flags));
			// Assigning Name to itself runs the Name setter again now that the native reference
			// exists.
			item.Name = item.Name;
		}

		[HandleProcessCorruptedStateExceptions()]
		protected virtual void Dispose(bool disposing) {
			if (disposing) {
				this.DisposeManaged();
			} else {
				this.DisposeUnmanaged();
			}
		}

		public void Dispose() {
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		private void DisposeManaged() {
			this.DisposeUnmanaged();
		}

		private void DisposeUnmanaged() {
			if (this._isConnected) {
				ThreadContext tc = this._tc;
				// Disconnect is skipped when _tc is null or not IsValid.
				if ((null != tc) && tc.IsValid) {
					this.Disconnect();
				}
			}
		}

		// Fields
		internal bool _isConnected;
		internal ThreadContext _tc;
		internal List<DataObject> _DOList;
	}
}
