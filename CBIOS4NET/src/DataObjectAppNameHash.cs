using System;
using System.Runtime.InteropServices;

namespace CBIOS4NET
{
	/// <summary>
	/// \~english
	/// Application name hash data object class
	/// \~russian
	/// Класс для работы с объектом "Хэш имени приложения"
	/// </summary>
	public partial class DataObjectAppNameHash : DataObject
	{
		/// <summary>
		/// \~english
		/// Initializes application name hash data object interface
		/// 
		/// \~russian
		/// </summary>
		/// <param name="handle">\~english Handle to access TLBOS \~russian Дескриптор доступа к TEOS</param>
		/// <param name="ram">\~english The RAM number where the data object is located \~russian Номер RAM-области, где находится объект данных</param>
		/// <param name="offset">\~english Offset in BYTEs from RAM beginning \~russian Смещение в байтах от начала RAM-области</param>
		public DataObjectAppNameHash(UInt32 handle, RAM ram, UInt32 offset) : base(handle, ram, DataObjectType.DOAppHash, offset) { }
		/// <summary>
		/// \~english
		/// Sets application path hash for the file specified
		/// \~russian
		/// Устанавливает хэш пути для приложения заданного файла
		/// </summary>
		/// <param name="value"></param>
		[Obsolete("SetHash without specifying password is deprecated")]
		public void SetHash(string value)
		{
			// Value is the application file whose path hash is stored; it is written with a null
			// password.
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
			// No argument is given, so the stored hash is checked against state known to the key,
			// not a value from the caller.
			return Verify((string)null);
		}
		#region Private types
		/// <summary>
		/// Verify delegates take only a password, in step with Verify().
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
