using System;
using System.Runtime.InteropServices;

namespace CBIOS4NET
{
	/// <summary>
	/// \~english
	/// CodeBase linking DataObjectNumberOfDays class
	/// \~russian
	/// Класс для работы с объектом CodeBase linking DataObjectNumberOfDays
	/// </summary>
	public partial class DataObjectExpirationDateRelative : DataObject
	{
		/// <summary>
		/// \~english
		/// Initializes CodeBase linking DataObjectNumberOfDays data object interface
		/// \~russian
		/// </summary>
		/// <param name="handle">\~english Handle to access TLBOS \~russian Дескриптор доступа к TEOS</param>
		/// <param name="ram">\~english The RAM number where the data object is located \~russian Номер RAM-области, где находится объект данных</param>
		/// <param name="offset">\~english Offset in BYTEs from RAM beginning \~russian Смещение в байтах от начала RAM-области</param>
		public DataObjectExpirationDateRelative(UInt32 handle, RAM ram, UInt32 offset): base(handle, ram, DataObjectType.DONumberOfDays, offset) {}

		/// <summary>
		/// \~english
		/// Sets Value property to the value specified
		/// \~russian
		/// Устанавливает свойство Value в заданное значение
		/// </summary>
		/// <param name="value"></param>
		public virtual UInt32 Value
		{
			// The setter sends the value with a null password; the class shows no getter.
			set
			{
				// The cast to string selects the string-password overload and avoids an ambiguous
				// call with the Byte[] overload.
				SetValue(value, (string)null);
			}
		}
		/// <summary>
		/// \~english
		/// Verifies if the property Value is equals to the value specified
		/// \~russian
		/// Проверяет, равно ли свойство Value заданному в параметрах значению
		/// </summary>
		/// <returns>True - if yes</returns>
		[return: MarshalAs(UnmanagedType.U1)]
		public bool Verify()
		{
			// Unlike the matching class for number of days, this overload is not marked obsolete,
			// so callers get no warning for leaving out the password.
			return Verify((string)null);
		}
		/// <summary>
		/// \~english
		/// Sets "get option for this TEOS application" to always return SUCCESS in <code>DataObject::GetValue</code>.
		/// \~russian
		/// </summary>
		public void Unlimited()
		{
			// The null password goes through the string overload; the key decides whether it is
			// accepted.
			Unlimited((string)null);
		}
		/// <summary>
		/// \~english
		/// Increases the property DaysCount by one day and decreases the property Value by one day
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Inc(Byte[] password)
		{
			// A one-day step with the Byte[] password passed through unchanged.
			Inc(1, password);
		}
		/// <summary>
		/// \~english
		/// Increases the property DaysCount by one day and decreases the property Value by one day
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Inc(string password)
		{
			Inc(1, password);
		}
		/// <summary>
		/// \~english
		/// Increases the property DaysCount by specified day number and decreases the property Value by the same day number
		/// \~russian
		/// </summary>
		/// <param name="days"></param>
		public void Inc(UInt32 days)
		{
			// The day count is forwarded with no password; no check on zero or overflow happens
			// here.
			Inc(days, (string)null);
		}
		/// <summary>
		/// \~english
		/// Increases the property DaysCount by one day and decreases the property Value by one day
		/// \~russian
		/// </summary>
		public void Inc()
		{
			// Same as Inc(1) with no password.
			Inc(1, (string)null);
		}
		/// <summary>
		/// \~english
		/// Decrements the property DaysCount by one day and increments the property Value by one day
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Dec(Byte[] password)
		{
			// A one-day step in the direction opposite to Inc.
			Dec(1, password);
		}
		/// <summary>
		/// \~english
		/// Decrements the property DaysCount by one day and increments the property Value by one day
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Dec(string password)
		{
			Dec(1, password);
		}
		/// <summary>
		/// \~english
		/// Decrements the property DaysCount by specified day number and increases the property Value by the same day number
		/// \~russian
		/// </summary>
		/// <param name="days"></param>
		public void Dec(UInt32 days)
		{
			// The day count is forwarded with no password through the string overload.
			Dec(days, (string)null);
		}
		/// <summary>
		/// \~english
		/// Decrements the property DaysCount by one day and increments the property Value by one day
		/// \~russian
		/// </summary>
		public void Dec()
		{
			// Same as Dec(1) with no password.
			Dec(1, (string)null);
		}
		/// <summary>
		/// \~english
		/// Clears DataObject - sets its value to 0, clears hashes.
		/// \~russian
		/// Очищает объект - устанавливает его значение в 0, очищает хэши
		/// </summary>
		public void Clear()
		{
			// Value and hashes are reset using a null password.
			Clear((string)null);
		}

		#region Private types
		/// <summary>
		/// Each delegate mirrors one overload's signature; an extra GetValueBool delegate is
		/// declared here that the number-of-days class lacks.
		/// </summary>
		private delegate void __tc_ClearByte_deleg(Byte[] password);
		private delegate void __tc_Clear_deleg(string password);
		private delegate void __tc_DecByte_deleg(UInt32 days, Byte[] password);
		private delegate void __tc_Dec_deleg(UInt32 days, string password);
		/// <summary>
		/// U1 marshals the bool result as one byte rather than a four-byte BOOL.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_GetValueBool_deleg();
		private delegate UInt32 __tc_GetValue_deleg();
		private delegate void __tc_IncByte_deleg(UInt32 days, Byte[] password);
		private delegate void __tc_Inc_deleg(UInt32 days, string password);
		private delegate void __tc_SetValueByte_deleg(UInt32 value, Byte[] password);
		private delegate void __tc_SetValue_deleg(UInt32 value, string password);
		private delegate void __tc_UnlimitedByte_deleg(Byte[] password);
		private delegate void __tc_Unlimited_deleg(string password);
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_VerifyByte_deleg(Byte[] password);
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_Verify_deleg(string password);
		#endregion
	 }
}
