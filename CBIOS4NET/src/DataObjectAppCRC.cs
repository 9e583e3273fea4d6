using System;
using System.Runtime.InteropServices;

namespace CBIOS4NET
{
	/// <summary>
	/// \~english
	/// Class to manage the CRC of application data object
	/// \~russian
	/// Класс для работы с объектом CRC приложения
	/// </summary>
	public partial class DataObjectAppCRC : DataObject
	{
		/// <summary>
		/// The constructor binds the object to DOAppCRC at the given RAM and byte offset.
		/// </summary>
		public DataObjectAppCRC(UInt32 handle, RAM ram, UInt32 offset) : base(handle, ram, DataObjectType.DOAppCRC, offset) { }
		/// <summary>
		/// \~english
		/// Sets application CRC for specified file path
		/// \~russian
		/// Устанавливает CRC приложения для заданного пути к файлу
		/// </summary>
		/// <param name="value"></param>
		[Obsolete("SetHash without specifying password is deprecated")]
		public void SetHash(string value)
		{
			// Value is a file path that the CRC is taken from; it is written with a null password.
			SetHash(value, (string)null);
		}
		/// <summary>
		/// \~english
		/// Verifies hash/CRC value
		/// \~russian
		/// Проверяет хэш/CRC
		/// </summary>
		/// <returns>True - if verified status is true</returns>
		[Obsolete("Verify without specifying password is deprecated")]
		[return: MarshalAs(UnmanagedType.U1)]
		public bool Verify()
		{
			// Unlike the password-hash Verify, no input is given, so the check uses what the key
			// already stores.
			return Verify((string)null);
		}
		#region Private types
		/// <summary>
		/// Verify delegates take only a password, matching the argument-free Verify.
		/// </summary>
		private delegate void __tc_SetHashByte_deleg(string value, Byte[] password);
		private delegate void __tc_SetHash_deleg(string value, string password);
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_VerifyByte_deleg(Byte[] password);
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_Verify_deleg(string password);
		#endregion
	 }
}
