/*
 * Reads a box's information record and serial number from the native driver and caches them in
 * fields. GetInfo and the serial read first move onto the thread of `_tc` when one is set and the
 * caller is on another thread. They then call the virtual ReadInfo and ReadSerial, which BoxHandle
 * overrides to address a box by its index. Fill copies the record into the cached fields, and
 * Password shapes passwords into the zero-terminated bytes the native calls take.
 */
using System;
using System.Text;
using CbiosDriver;

namespace CBIOS4NET
{
	/// <summary>
	/// Box information as the driver reports it, and the driver calls the box classes make.
	/// </summary>
	public unsafe partial class BoxInfo
	{
		/// <summary>
		/// Gets the serial number of the box (its label digits as ASCII bytes).
		/// </summary>
		public virtual byte[] SerialNumber
		{
			get
			{
				// The first successful read is kept; a failing read throws from Verify and leaves
				// the field null, so the next get asks the driver again.
				if (_serialNum == null)
					_serialNum = GetSerialNum();
				return _serialNum;
			}
		}

		/// <summary>Reads the box information into the cached fields.</summary>
		internal void GetInfo()
		{
			// With no `_tc`, or when already on its thread, the driver is called directly on the
			// current thread.
			if (_tc != null && _tc.InvokeRequired)
			{
				_tc.Invoke(new __tc_GetInfo_deleg(GetInfo), new object[0]);
				return;
			}
			BoxInfoRec rec;
			// A non-zero status throws before Fill, so the cached fields are not touched by a
			// failed read.
			CBIOSException.Verify(ReadInfo(&rec));
			Fill(&rec);
		}

		/// <summary>
		/// Copies each record field, casting raw numbers to the info enums. `_gotInfo` is set last,
		/// after every field is assigned.
		/// </summary>
		internal void Fill(BoxInfoRec* r)
		{
			_type = (BoxTypeInfo)r->BoxType;
			_dwModel = (BoxModelInfo)r->Model;
			_bLogin = (BoxLoginInfo)r->Login;
			_boxVersion = new BoxVersion(r->VersionHi, r->VersionLo);
			_memSize = new BoxRAMSize(r->Ram, r->Ram1, r->Ram2, r->Ram3, r->Ram4, r->Ram5);
			_wCBIOS = r->CbiosVersion;
			_dwDeveloperID = r->DeveloperId;
			_dwBoxName = r->BoxName;
			// Any non-zero byte counts as enabled, not only 1.
			mpiEnabled = r->Mpi != 0;
			_appPolicy = r->AppPolicy != 0;
			_label = Trim(r->Label);
			_gotInfo = true;
		}

		/// <summary>An opened box answers for itself; a handle answers by its index.</summary>
		private protected virtual uint ReadInfo(BoxInfoRec* rec) => Module1.CBIOS_GetBoxInfoAdv(rec);
		/// <summary>
		/// The driver writes into the buffer that GetSerialNum allocates on the stack.
		/// </summary>
		private protected virtual uint ReadSerial(byte* serial) => Module1.CBIOS_GetSerialNum(serial);

		byte[] GetSerialNum()
		{
			if (_tc != null && _tc.InvokeRequired)
				return (byte[])_tc.Invoke(new __tc_GetSerialNum_deleg(GetSerialNum), new object[0]);
			// 17 bytes leave room for 16 characters and a terminator, while Trim reads at most the
			// first 16.
			byte* serial = stackalloc byte[17];
			CBIOSException.Verify(ReadSerial(serial));
			return Trim(serial);
		}

		/// <summary>The bytes of a zero-terminated 16-byte field.</summary>
		static byte[] Trim(byte* field)
		{
			// Counts up to the first zero byte or 16, whichever comes first; for example, "1234"
			// followed by a zero gives 4 bytes, and a field with no zero gives all 16.
			int n = 0;
			while (n < 16 && field[n] != 0) n++;
			byte[] bytes = new byte[n];
			for (int i = 0; i < n; i++) bytes[i] = field[i];
			return bytes;
		}

		/// <summary>A password as the driver takes it: zero-terminated, at most 16 characters.</summary>
		internal static byte[] Password(byte[] password)
		{
			if (password == null) return null;
			// The password ends at its first zero byte, or at its end when it has none; for
			// example, {0x41, 0x42, 0, 0x43} gives n = 2.
			int n = Array.IndexOf(password, (byte)0);
			if (n < 0) n = password.Length;
			// The limit counts only the bytes before the terminator.
			if (n > Helper.MaxPasswordLength)
				throw new CBIOSException((uint)CBIOSErrorCode.CBIOS4NETERR_TO_LONG_PASSWORD);
			// The extra byte stays zero from allocation, so the result is always terminated; an
			// empty password becomes a single zero byte.
			byte[] z = new byte[n + 1];
			Array.Copy(password, z, n);
			return z;
		}

		/// <summary>
		/// Encoding.ASCII turns each non-ASCII character into '?', which then counts towards the
		/// length limit.
		/// </summary>
		internal static byte[] Password(string password) => password == null ? null : Password(Encoding.ASCII.GetBytes(password));

		/// <summary>
		/// These wrappers return the raw driver status unchecked; callers decide whether to pass it
		/// through Verify.
		/// </summary>
		private protected static uint native_CBIOS_Startup() => Module1.CBIOS_Startup();
		private protected static uint native_CBIOS_OpenByIndex(int index, ushort appId) => Module1.CBIOS_OpenByIndex(index, appId);
		private protected static uint native_CBIOS_CheckBox() => Module1.CBIOS_CheckBox();
		private protected static uint native_CBIOS_Close() => Module1.CBIOS_Close();
		private protected static uint native_CBIOS_Disconnect() => Module1.CBIOS_Disconnect();
		private protected static uint native_CBIOS_Finish() => Module1.CBIOS_Finish();
		private protected static uint native_CBIOS_Logout() => Module1.CBIOS_Logout();
		private protected static uint native_CBIOS_LockBox() => Module1.CBIOS_LockBox();
		private protected static uint native_CBIOS_UnlockBox() => Module1.CBIOS_UnlockBox();
		private protected static uint native_CBIOS_LockLicence() => Module1.CBIOS_LockLicence();
		private protected static uint native_CBIOS_ReleaseLicence() => Module1.CBIOS_ReleaseLicence();
		private protected static int native_CBIOS_IsBoxLockedByOthers() => Module1.CBIOS_IsBoxLockedByOthers();
		private protected static int native_CBIOS_IsBoxLockedByOthersI(int index) => Module1.CBIOS_IsBoxLockedByOthersI(index);
	}

	public unsafe partial class BoxHandle
	{
		/// <summary>
		/// Both overrides pass `_index`, so GetInfo and SerialNumber on a handle reach the box at
		/// that index rather than the one the base calls use.
		/// </summary>
		private protected override uint ReadInfo(BoxInfoRec* rec) => Module1.CBIOS_GetBoxInfoAdvI(_index, rec);
		private protected override uint ReadSerial(byte* serial) => Module1.CBIOS_GetSerialNumI(_index, serial);
	}
}
