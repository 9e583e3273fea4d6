using System;

namespace CBIOS4NET
{
	/// <summary>
	/// \~english
	/// Managed memory object
	/// \~russian
	/// </summary>
	public partial class DataObjectMemory : DataObject
	{
		/// <summary>
		/// The constructor binds the object to DOMemory at the given RAM and byte offset.
		/// </summary>
		public DataObjectMemory(UInt32 handle, RAM ram, UInt32 offset) : base(handle, ram, DataObjectType.DOMemory, offset) { }
		/// <summary>
		/// \~english
		/// Gets memory value
		/// \~russian
		/// </summary>
		/// <param name="memSize"></param>
		/// <returns></returns>
		public Byte[] GetMemory(UInt32 memSize)
		{
			// Reads memSize bytes from the start of the block, since the internal offset is 0.
			return GetMemory(memSize, 0);
		}
		/// <summary>
		/// \~english
		/// Sets memory value
		/// \~russian
		/// </summary>
		/// <param name="value"></param>
		/// <param name="password"></param>
		public void SetMemory(Byte[] value, Byte[] password)
		{
			// Writes from the block's start with the given byte password.
			SetMemory(value, 0, password);
		}
		/// <summary>
		/// \~english
		/// Sets memory value
		/// \~russian
		/// </summary>
		/// <param name="value"></param>
		/// <param name="password"></param>
		public void SetMemory(Byte[] value, string password)
		{
			// Writes from the block's start with the given string password.
			SetMemory(value, 0, password);
		}
		/// <summary>
		/// \~english
		/// Sets memory value
		/// \~russian
		/// </summary>
		/// <param name="value"></param>
		/// <param name="offset"></param>
		[Obsolete("SetMemory without specifying password is deprecated")]
		public void SetMemory(Byte[] value, UInt32 offset)
		{
			// The offset counts from the object's start, not from the RAM start that the
			// constructor's offset gives.
			SetMemory(value, offset, (string)null);
		}
		/// <summary>
		/// \~english
		/// Sets memory value
		/// \~russian
		/// </summary>
		/// <param name="value"></param>
		[Obsolete("SetMemory without specifying password is deprecated")]
		public void SetMemory(Byte[] value)
		{
			// Writes at offset 0 with a null password.
			SetMemory(value, 0, (string)null);
		}

		#region Private types
		/// <summary>
		/// Read delegates take size then offset; write delegates take data, offset, then password.
		/// </summary>
		private delegate Byte[] __tc_GetMemory_deleg(UInt32 size, UInt32 offset);
		private delegate void __tc_SetMemoryByte_deleg(Byte[] value, UInt32 offset, Byte[] password);
		private delegate void __tc_SetMemory_deleg(Byte[] value, UInt32 offset, string password);
		#endregion
	}
}
