using System;

namespace CBIOS4NET
{
	/// <summary>
	/// \~english
	/// DWORD data object class
	/// \~russian
	/// Класс для работы с объектом UINT32
	/// </summary>
	public partial class DataObjectDWORD : DataObject
	{
		/// <summary>
		/// \~english
		/// Initializes DWORD data object interface
		/// 
		/// \~russian
		/// </summary>
		/// <param name="handle">\~english Handle to access TEOS \~russian Дескриптор доступа к TEOS</param>
		/// <param name="ram">\~english The RAM number where the data object is located \~russian Номер RAM-области, где находится объект данных</param>
		/// <param name="offset">\~english Offset in BYTEs from RAM beginning \~russian Смещение в байтах от начала RAM-области</param>
		public DataObjectDWORD(UInt32 handle, RAM ram, UInt32 offset) : base(handle, ram, DataObjectType.DODWORD, offset) { }

		/// <summary>
		/// \~english
		/// Gets/Sets the DWORD value
		/// \~russian
		/// Извлекает/устанавливает значение DWORD
		/// </summary>
		public virtual UInt32 Value
		{
			// A 32-bit value is written with a null password; a getter is not declared in this
			// part.
			set
			{
				// The (string) cast selects the string-password overload of SetValue.
				SetValue(value, (string)null);
			}
		}
		#region Private types
		/// <summary>
		/// Only get and set delegates exist, since a DWORD object has no counting or verify
		/// operations.
		/// </summary>
		private delegate UInt32 __tc_GetValue_deleg();
		private delegate void __tc_SetValueByte_deleg(UInt32 value, Byte[] password);
		private delegate void __tc_SetValue_deleg(UInt32 value, string password);
		#endregion
	}
}
