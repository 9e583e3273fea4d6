using System;
using System.Runtime.InteropServices;

namespace CBIOS4NET
{
	/// <summary>
	/// \~english
	/// Password hash data object class
	/// \~russian
	/// Класс для работы с объектом "Хэш пароля"
	/// </summary>
	public partial class DataObjectPasswordHash : DataObject
	{
		/// <summary>
		/// \~english
		/// Initializes Password hash data object interface
		/// 
		/// \~russian
		/// </summary>
		/// <param name="handle">\~english Handle to access TCLEOS \~russian Дескриптор доступа к TCLEOS</param>
		/// <param name="ram">\~english The RAM number where the data object is located \~russian Номер RAM-области, где находится объект данных</param>
		/// <param name="offset">\~english Offset in BYTEs from RAM beginning \~russian Смещение в байтах от начала RAM-области</param>
		public DataObjectPasswordHash(UInt32 handle, RAM ram, UInt32 offset) : base(handle, ram, DataObjectType.DOPasswordHash, offset) { }

		/// <summary>
		/// \~english
		/// Sets password
		/// \~russian
		/// Устанавливает пароль
		/// </summary>
		/// <param name="value"></param>
		[Obsolete("SetHash without specifying password is deprecated")]
		public void SetHash(string value)
		{
			// The new hash source is written with a null object password through the string
			// overload.
			SetHash(value, (string)null);
		}
		/// <summary>
		/// \~english
		/// Verifies hash
		/// \~russian
		/// Проверяет хэш
		/// </summary>
		/// <param name="hash"></param>
		/// <returns>True - if verified status is true</returns>
		[Obsolete("Verify without specifying password is deprecated")]
		[return: MarshalAs(UnmanagedType.U1)]
		public bool Verify(string hash)
		{
			// The hash is compared on the key with a null password; the result is marshalled as a
			// one-byte bool.
			return Verify(hash, (string)null);
		}
		#region Private types
		/// <summary>
		/// Both delegates take the hash string first and the password second, matching the
		/// overloads.
		/// </summary>
		private delegate void __tc_SetHashByte_deleg(string value, Byte[] password);
		private delegate void __tc_SetHash_deleg(string value, string password);
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_VerifyByte_deleg(string hash, Byte[] password);
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_Verify_deleg(string hash, string password);
		#endregion
	}
}
