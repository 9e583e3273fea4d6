/*
 * Collects ActivationRecord items and two optional RijndaelCryptKey values and turns them into an
 * activation code. Each MakeActivationCode overload hands MakeActivationCodeCore a new
 * ThreadContext, the transaction mark, the decrypt keys, the session and private keys or nulls,
 * and an array of records. CreateMap fills a temporary partition from the steps of all records and
 * returns what its Save produces. The ICollection members forward to the private list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Security.Cryptography;
using System.Windows.Forms;

namespace CBIOS4NET.RFP {
	public partial class ActivationSequenceBuilder : ICollection<ActivationRecord> {
		/// <summary>
		/// Matches MakeActivationCodeCore's parameter list, so that method group can be cast to it.
		/// </summary>
		private delegate Byte[] MakeActivationCodeCoreDeleg(ThreadContext tc, UInt32 transactionMark, DecryptKeys keys, RijndaelCryptKey keySession, RijndaelCryptKey keyPrivate, ActivationRecord[] records);


		// Methods
		public ActivationSequenceBuilder(IEnumerable<ActivationRecord> records) {
			// Copies the records into a new list, so later changes to the source do not affect the
			// builder; a null source throws ArgumentNullException.
			_records = new List<ActivationRecord>(records);
		}

		public ActivationSequenceBuilder() {
			_records = new List<ActivationRecord>();
		}

		/// <summary>
		/// Because of params, records may be listed inline, and giving none passes an empty array.
		/// </summary>
		public static Byte[] MakeActivationCode(UInt32 transactionMark, DecryptKeys keys, RijndaelCryptKey keySession, RijndaelCryptKey keyPrivate, params ActivationRecord[] records) {
			return MakeActivationCodeCore(new ThreadContext(), transactionMark, keys, keySession, keyPrivate, records);
		}

		public static Byte[] MakeActivationCode(UInt32 transactionMark, DecryptKeys keys, params ActivationRecord[] records) {
			// Without key arguments, both Rijndael keys reach the core as null.
			return MakeActivationCodeCore(new ThreadContext(), transactionMark, keys, (RijndaelCryptKey)null, (RijndaelCryptKey)null, records);
		}

		public Byte[] MakeActivationCode(UInt32 transactionMark, DecryptKeys keys) {
			// Snapshots the list into an array so the core sees a fixed set; KeySession and
			// KeyPrivate stay null unless set.
			ActivationRecord[] records = new ActivationRecord[this.Count];
			this.CopyTo(records, 0);
			return MakeActivationCodeCore(new ThreadContext(), transactionMark, keys, this.KeySession, this.KeyPrivate, records);
		}

		private static Byte[] CreateMap(ActivationRecord[] records) {
			int index;
			Partition partition = new Partition();
			// Setting _tc and _isConnected directly puts the partition in its connected state
			// without a connect call. Each Add below therefore also gives the object the
			// partition's _tc and creates its native reference through CreateRef.
			partition._tc = new ThreadContext();
			partition._isConnected = true;
			// Steps from all records go into the one partition in order: all of record 0's steps
			// first, then record 1's, and so on.
			for (index = 0; index < records.Length; index++) {
				ActivationRecordStep step;
				DataObject o;
				int stepIndex;
				for (stepIndex = 0; stepIndex < records[index].Count; stepIndex++) {
					step = records[index][stepIndex];
					o = null;
					// The step's type code picks the DataObject subclass. Most take handle, RAM
					// number and offset from the step. DORsa and DOAes pass only handle and
					// offset, and the distributor, client, fixed, private and session kinds pass
					// only the handle.
					switch (((DataObjectType) step._doType)) {
						case DataObjectType.DOExpirationDate: {
							o = new DataObjectExpirationDate(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DOExpirationDateEx: {
							o = new DataObjectExpirationDateEx(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DONumberOfDays: {
							o = new DataObjectNumberOfDays(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DOTimeAllowed: {
							o = new DataObjectTimeAllowed(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DORunCounter: {
							o = new DataObjectRunCounter(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DOPasswordHash: {
							o = new DataObjectPasswordHash(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DOCounter: {
							break;
						}
						case DataObjectType.DONetLicence: {
							o = new DataObjectNetLicence(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DODWORD: {
							o = new DataObjectDWORD(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DORemainder: {
							break;
						}
						case DataObjectType.DOAppHash: {
							o = new DataObjectAppNameHash(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DOAppCRC: {
							o = new DataObjectAppCRC(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DOMemory: {
							o = new DataObjectMemory(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DORsa: {
							o = new DataObjectRsa(step.Handle, step.Offset);
							break;
						}
						case DataObjectType.DORsaDistibutor: {
							o = new DataObjectRsaDistributor(step.Handle);
							break;
						}
						case DataObjectType.DORsaClient: {
							o = new DataObjectRsaClient(step.Handle);
							break;
						}
						case DataObjectType.DOAes: {
							// DataObjectAes fixes RAM.RAM1 in its constructor, so no RAM number is
							// passed.
							o = new DataObjectAes(step.Handle, step.Offset);
							break;
						}
						case DataObjectType.DOAesFixed: {
							o = new DataObjectAesFixed(step.Handle);
							break;
						}
						case DataObjectType.DOAesPrivate: {
							o = new DataObjectAesPrivate(step.Handle);
							break;
						}
						case DataObjectType.DOAesSession: {
							o = new DataObjectAesSession(step.Handle);
							break;
						}
						case DataObjectType.DORsaEx: {
							o = new DataObjectRsaEx(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DOAesEx: {
							o = new DataObjectAesEx(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DOSignature: {
							o = new DataObjectSignature(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DONetLicenceEx: {
							o = new DataObjectNetLicenceEx(step.Handle, step.RamNumber, step.Offset);
							break;
						}
						case DataObjectType.DOCryptedData: {
							break;
						}
						case DataObjectType.DOBinding: {
							o = new DataObjectBinding(step.Handle, step.RamNumber, step.Offset);
							break;
						}
					}
					partition.Add(o);
				}
			}
			// Returns whatever Save produces for the filled partition.
			return partition.Save();
		}

		// Properties
		public ActivationRecord this[int index] {
			get {
				return this._records[index];
			}
		}

		/// <summary>
		/// Returns the first record whose AppId equals wAppId; no match throws KeyNotFoundException
		/// rather than returning null.
		/// </summary>
		public ActivationRecord GetByAppId(UInt16 wAppId) {
			for (int index = 0; index < this._records.Count; index++) {
				if (this._records[index].AppId == wAppId) {
					return this._records[index];
				}
			}
			throw new KeyNotFoundException();
		}

		// Methods
		public virtual void Add(ActivationRecord item) {
			this._records.Add(item);
		}

		public virtual void Clear() {
			this._records.Clear();
		}

		public virtual bool Contains(ActivationRecord item) {
			return this._records.Contains(item);
		}

		public virtual void CopyTo(ActivationRecord[] array, int arrayIndex) {
			this._records.CopyTo(array, arrayIndex);
		}

		// Properties
		public virtual RijndaelCryptKey KeySession {
			get {
				return this._keySession;
			}
			set {
				this._keySession = value;
			}
		}

		public virtual RijndaelCryptKey KeyPrivate {
			get {
				return this._keyPrivate;
			}
			set {
				this._keyPrivate = value;
			}
		}

		public virtual int Count {
			get {
				return this._records.Count;
			}
		}

		/// <summary>
		/// Always false, so the list can be changed at any time.
		/// </summary>
		public virtual bool IsReadOnly {
			get {
				return false;
			}
		}

		// Methods
		public virtual bool Remove(ActivationRecord item) {
			return this._records.Remove(item);
		}

		public virtual IEnumerator<ActivationRecord> GetEnumerator() {
			return this._records.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator() {
			return this.GetEnumerator();
		}

		// Fields
		private List<ActivationRecord> _records;
		private RijndaelCryptKey _keySession;
		private RijndaelCryptKey _keyPrivate;
	}
}
