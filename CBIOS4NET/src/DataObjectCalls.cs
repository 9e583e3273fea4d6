/*
 * Turns data-object operations into native driver calls. Each public method on the data-object
 * classes converts its arguments to bytes: numbers become words through BitConverter, text becomes
 * ASCII, and dates become day-month-year text. It then hands them to DOCall's Do, Verify, Get,
 * Clear or SetName. These wrap the native call in Run, which refuses an object without a thread
 * context and otherwise runs the call on that context's thread. Every native status passes through
 * CBIOSException.Verify, except that an expired status from Verify becomes false.
 */
using System;
using System.Globalization;
using System.Text;
using CBIOS4NET.RFP;

namespace CBIOS4NET
{
	/// <summary>
	/// The driver calls of the data objects. A data object works only while its partition is
	/// connected to an opened box; the calls then run on that box's context thread. Values go to
	/// the driver as 4-byte little-endian words or ASCII text, passwords zero-terminated.
	/// </summary>
	internal static unsafe class DOCall
	{
		/// <summary>Runs f on the object's context thread.</summary>
		internal static T Run<T>(DataObject o, Func<T> f)
		{
			// The context is read once, so the null check and the call use the same instance.
			ThreadContext tc = o._tc;
			// The context is null until Partition.Connect assigns it, so an unconnected object
			// fails here before any native call.
			if (tc == null)
				throw new CBIOSException((uint)CBIOSErrorCode.CBIOS4NETERR_APP_NOT_OPENED);
			// Across threads the result comes back as object and is cast to T; on the context
			// thread f runs directly.
			return tc.InvokeRequired ? (T)tc.Invoke(f, new object[0]) : f();
		}

		/// <summary>Runs an action (set, inc, dec, unlimited) on the object.</summary>
		internal static void Do(DataObject o, ActionType action, byte[] data, uint parameter, byte[] password)
		{
			// The lambda returns Verify's uint only to give Run a result type; the value is
			// discarded.
			Run(o, () =>
			{
				// The password is converted after Run's context check, so an unconnected object
				// reports APP_NOT_OPENED even when the password is also too long.
				byte[] pw = BoxInfo.Password(password);
				// Pinning a null array gives a null pointer, so null data goes out as a null
				// pointer with length 0, as Unlimited sends it.
				fixed (byte* d = data, p = pw)
					return CBIOSException.Verify(Module1.TEOS_DoOperation(o._handle, (uint)action, d, (uint)(data?.Length ?? 0), parameter, p));
			});
		}

		/// <summary>
		/// The value becomes a 4-byte word with parameter 0; for example, Inc(30) sends 1E 00 00 00
		/// on a little-endian machine.
		/// </summary>
		internal static void Do(DataObject o, ActionType action, uint value, byte[] password) => Do(o, action, BitConverter.GetBytes(value), 0, password);

		/// <summary>Clears the object's value.</summary>
		internal static void Clear(DataObject o, byte[] password) => Run(o, () => Clear(o._handle, password));

		/// <summary>
		/// Calls the driver directly on the current thread with no context check; the DataObject
		/// overload above adds that check and the thread switch.
		/// </summary>
		internal static uint Clear(uint handle, byte[] password)
		{
			fixed (byte* p = BoxInfo.Password(password))
				return CBIOSException.Verify(Module1.TEOS_DoClear(handle, p));
		}

		/// <summary>
		/// Verifies the object against data: true when it holds, false when it has run out
		/// (expired); any other refusal throws.
		/// </summary>
		internal static bool Verify(DataObject o, byte[] data, byte[] password)
		{
			return Run(o, () =>
			{
				byte[] pw = BoxInfo.Password(password);
				uint status;
				fixed (byte* d = data, p = pw)
					status = Module1.TEOS_DoVerify(o._handle, d, (uint)(data?.Length ?? 0), 0, p);
				// The expired status is tested before Verify so it yields false instead of a
				// throw; zero gives true, and any other code throws.
				if (status == (uint)CBIOSErrorCode.TEOSERR_EXPIRED)
					return false;
				CBIOSException.Verify(status);
				return true;
			});
		}

		/// <summary>Reads the object's value.</summary>
		internal static byte[] Get(DataObject o, uint parameter, byte[] password)
		{
			return Run(o, () =>
			{
				byte[] pw = BoxInfo.Password(password);
				// Two-call pattern: the first call, with a null buffer, learns the size; the
				// second fills an array of that size.
				uint size = 0;
				fixed (byte* p = pw)
				{
					CBIOSException.Verify(Module1.TEOS_DoGet(o._handle, null, &size, parameter, p));
					// With size 0 the array is empty and pinning it gives a null pointer; the
					// array keeps the first call's length whatever the second call writes into
					// size.
					byte[] value = new byte[size];
					fixed (byte* v = value)
						CBIOSException.Verify(Module1.TEOS_DoGet(o._handle, v, &size, parameter, p));
					return value;
				}
			});
		}

		/// <summary>Names the object's reference in the box (reference parameter 0).</summary>
		internal static void SetName(DataObject o, string name)
		{
			// The terminator is appended before conversion and counted in the length; for example,
			// "Demo" goes out as 5 bytes. Conversion runs on the caller's thread, before Run.
			byte[] text = Ascii(name + "\0");
			Run(o, () =>
			{
				fixed (byte* t = text)
					return CBIOSException.Verify(Module1.TEOS_DoRefSetParameter(o._handle, 0, t, (uint)text.Length));
			});
		}

		internal static byte[] Pw(string password) => BoxInfo.Password(password);
		/// <summary>
		/// Null stays null, so a null value reaches the driver as a null pointer with length 0.
		/// </summary>
		internal static byte[] Ascii(string value) => value == null ? null : Encoding.ASCII.GetBytes(value);

		/// <summary>A date as the driver reads it, e.g. "05 Mar 2030".</summary>
		internal static byte[] Date(DateTime date) => Ascii(date.ToString("dd MMM yyyy", new CultureInfo("en-GB", true)));
	}

	public partial class DataObjectExpirationDate
	{
		/// <summary>
		/// String overloads here convert the password with Pw, then forward to the byte-array
		/// overload.
		/// </summary>
		public void SetExpirationDate(DateTime value, string password) => SetExpirationDate(value, DOCall.Pw(password));
		/// <summary>
		/// The date goes out as en-GB text without a time part, whatever the thread's culture.
		/// </summary>
		public void SetExpirationDate(DateTime value, byte[] password) => DOCall.Do(this, ActionType.DO_SET, DOCall.Date(value), 0, password);
		public bool Verify(string password) => Verify(DOCall.Pw(password));
		/// <summary>
		/// No data is sent; the result depends only on the driver status.
		/// </summary>
		public bool Verify(byte[] password) => DOCall.Verify(this, null, password);
		public void Unlimited(string password) => Unlimited(DOCall.Pw(password));
		public void Unlimited(byte[] password) => DOCall.Do(this, ActionType.DO_UNLIMITED, null, 0, password);
		public void Inc(UInt32 days, string password) => Inc(days, DOCall.Pw(password));
		public void Inc(UInt32 days, byte[] password) => DOCall.Do(this, ActionType.DO_INC, days, password);
		public void Dec(UInt32 days, string password) => Dec(days, DOCall.Pw(password));
		public void Dec(UInt32 days, byte[] password) => DOCall.Do(this, ActionType.DO_DEC, days, password);
		public void Clear(string password) => Clear(DOCall.Pw(password));
		public void Clear(byte[] password) => DOCall.Clear(this, password);
	}

	public partial class DataObjectExpirationDateEx
	{
		/// <summary>
		/// This class offers only byte-array password overloads.
		/// </summary>
		public void Inc(UInt32 days, byte[] password) => DOCall.Do(this, ActionType.DO_INC, days, password);
		public void Dec(UInt32 days, byte[] password) => DOCall.Do(this, ActionType.DO_DEC, days, password);
		public bool Verify(byte[] password) => DOCall.Verify(this, null, password);
		public void Unlimited(byte[] password) => DOCall.Do(this, ActionType.DO_UNLIMITED, null, 0, password);
		public void Clear(byte[] password) => DOCall.Clear(this, password);
	}

	public partial class DataObjectExpirationDateRelative
	{
		/// <summary>
		/// The value is sent as a 4-byte word with DO_SET and parameter 0.
		/// </summary>
		public void SetValue(UInt32 value, string password) => DOCall.Do(this, ActionType.DO_SET, value, DOCall.Pw(password));
		public bool Verify(string password) => DOCall.Verify(this, null, DOCall.Pw(password));
		public void Unlimited(string password) => DOCall.Do(this, ActionType.DO_UNLIMITED, null, 0, DOCall.Pw(password));
		public void Inc(UInt32 days, string password) => Inc(days, DOCall.Pw(password));
		public void Inc(UInt32 days, byte[] password) => DOCall.Do(this, ActionType.DO_INC, days, password);
		public void Dec(UInt32 days, string password) => Dec(days, DOCall.Pw(password));
		public void Dec(UInt32 days, byte[] password) => DOCall.Do(this, ActionType.DO_DEC, days, password);
		public void Clear(string password) => DOCall.Clear(this, DOCall.Pw(password));
	}

	public partial class DataObjectNumberOfDays
	{
		public void SetValue(UInt32 value, string password) => DOCall.Do(this, ActionType.DO_SET, value, DOCall.Pw(password));
		public bool Verify(string password) => DOCall.Verify(this, null, DOCall.Pw(password));
		public void Unlimited(string password) => DOCall.Do(this, ActionType.DO_UNLIMITED, null, 0, DOCall.Pw(password));
		public void Inc(UInt32 days, string password) => Inc(days, DOCall.Pw(password));
		public void Inc(UInt32 days, byte[] password) => DOCall.Do(this, ActionType.DO_INC, days, password);
		public void Dec(UInt32 days, string password) => Dec(days, DOCall.Pw(password));
		public void Dec(UInt32 days, byte[] password) => DOCall.Do(this, ActionType.DO_DEC, days, password);
		public void Clear(string password) => DOCall.Clear(this, DOCall.Pw(password));
	}

	public partial class DataObjectRunCounter
	{
		/// <summary>
		/// Unlike the other counters, this class has no Verify.
		/// </summary>
		public void SetValue(UInt32 value, string password) => DOCall.Do(this, ActionType.DO_SET, value, DOCall.Pw(password));
		public void Unlimited(string password) => DOCall.Do(this, ActionType.DO_UNLIMITED, null, 0, DOCall.Pw(password));
		public void Inc(UInt32 counter, string password) => Inc(counter, DOCall.Pw(password));
		public void Inc(UInt32 counter, byte[] password) => DOCall.Do(this, ActionType.DO_INC, counter, password);
		public void Dec(UInt32 counter, string password) => Dec(counter, DOCall.Pw(password));
		public void Dec(UInt32 counter, byte[] password) => DOCall.Do(this, ActionType.DO_DEC, counter, password);
		public void Clear(string password) => DOCall.Clear(this, DOCall.Pw(password));
	}

	public partial class DataObjectTimeAllowed
	{
		public void SetValue(UInt32 value, string password) => DOCall.Do(this, ActionType.DO_SET, value, DOCall.Pw(password));
		/// <summary>True while <paramref name="seconds"/> more seconds of use are allowed.</summary>
		public bool Verify(UInt32 seconds, string password) => DOCall.Verify(this, BitConverter.GetBytes(seconds), DOCall.Pw(password));
		public void Unlimited(string password) => DOCall.Do(this, ActionType.DO_UNLIMITED, null, 0, DOCall.Pw(password));
		public void Inc(UInt32 seconds, string password) => Inc(seconds, DOCall.Pw(password));
		public void Inc(UInt32 seconds, byte[] password) => DOCall.Do(this, ActionType.DO_INC, seconds, password);
		public void Dec(UInt32 seconds, string password) => Dec(seconds, DOCall.Pw(password));
		public void Dec(UInt32 seconds, byte[] password) => DOCall.Do(this, ActionType.DO_DEC, seconds, password);
		public void Clear(string password) => DOCall.Clear(this, DOCall.Pw(password));
		/// <summary>The driver's clear; the first half passes 0 for "no password".</summary>
		static uint TEOS_DoClear(uint handle, int noPassword) => DOCall.Clear(handle, null);
	}

	public partial class DataObjectNetLicence
	{
		public void Inc(UInt32 counter, string password) => Inc(counter, DOCall.Pw(password));
		public void Inc(UInt32 counter, byte[] password) => DOCall.Do(this, ActionType.DO_INC, counter, password);
	}

	public partial class DataObjectNetLicenceEx
	{
		public void Inc(Byte counter, String password) => Inc(counter, DOCall.Pw(password));
		/// <summary>
		/// The byte counter is widened to uint by the Do overload, so it still goes out as 4 bytes;
		/// for example, 5 becomes 05 00 00 00.
		/// </summary>
		public void Inc(Byte counter, Byte[] password) => DOCall.Do(this, ActionType.DO_INC, counter, password);
	}

	public partial class DataObjectDWORD
	{
		public void SetValue(UInt32 value, string password) => DOCall.Do(this, ActionType.DO_SET, value, DOCall.Pw(password));
	}

	public partial class DataObjectAppCRC
	{
		/// <summary>Stores the CRC of the file at path <paramref name="value"/>.</summary>
		public void SetHash(string value, string password) => DOCall.Do(this, ActionType.DO_SET, DOCall.Ascii(value), 0, DOCall.Pw(password));
		public bool Verify(string password) => DOCall.Verify(this, null, DOCall.Pw(password));
	}

	public partial class DataObjectAppNameHash
	{
		/// <summary>Stores the hash of the application name <paramref name="value"/>.</summary>
		public void SetHash(string value, string password) => DOCall.Do(this, ActionType.DO_SET, DOCall.Ascii(value), 0, DOCall.Pw(password));
		public bool Verify(string password) => DOCall.Verify(this, null, DOCall.Pw(password));
	}

	public partial class DataObjectPasswordHash
	{
		/// <summary>
		/// The value is sent as ASCII without a terminator, unlike SetName; Verify sends its text
		/// the same way.
		/// </summary>
		public void SetHash(string value, string password) => DOCall.Do(this, ActionType.DO_SET, DOCall.Ascii(value), 0, DOCall.Pw(password));
		/// <summary>True when <paramref name="hash"/> is the stored password.</summary>
		public bool Verify(string hash, string password) => DOCall.Verify(this, DOCall.Ascii(hash), DOCall.Pw(password));
	}

	public partial class DataObjectMemory
	{
		/// <summary>Reads <paramref name="memSize"/> bytes at <paramref name="offset"/> in the block.</summary>
		public Byte[] GetMemory(UInt32 memSize, UInt32 offset)
		{
			// The offset travels as Get's parameter, and no password is passed, so the driver gets
			// a null pointer for it.
			byte[] block = DOCall.Get(this, offset, null);
			// For example, a 64-byte block with memSize 16 returns its first 16 bytes, while
			// memSize 100 throws.
			if (block.Length < memSize)
				throw new ArgumentException("The memory block is shorter than the size asked for.");
			// Any memSize above int.MaxValue has already thrown above, since no array is that
			// long, so the cast always fits.
			Array.Resize(ref block, (int)memSize);
			return block;
		}

		/// <summary>
		/// The offset is passed as the driver parameter of DO_SET, and the bytes are sent as they
		/// are.
		/// </summary>
		public void SetMemory(Byte[] value, UInt32 offset, Byte[] password) => DOCall.Do(this, ActionType.DO_SET, value, offset, password);
		public void SetMemory(Byte[] value, UInt32 offset, string password) => SetMemory(value, offset, DOCall.Pw(password));
	}
}
