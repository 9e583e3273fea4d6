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
	public partial class DataObjectNumberOfDays : DataObject
	{
		/// <summary>
		/// \~english
		/// Initializes CodeBase linking DataObjectNumberOfDays data object interface
		/// \~russian
		/// </summary>
		/// <param name="handle">\~english Handle to access TLBOS \~russian Дескриптор доступа к TEOS</param>
		/// <param name="ram">\~english The RAM number where the data object is located \~russian Номер RAM-области, где находится объект данных</param>
		/// <param name="offset">\~english Offset in BYTEs from RAM beginning \~russian Смещение в байтах от начала RAM-области</param>
		public DataObjectNumberOfDays(UInt32 handle, RAM ram, UInt32 offset): base(handle, ram, DataObjectType.DONumberOfDays, offset) {}

		/// <summary>
		/// \~english
		/// Sets Value property to the value specified
		/// \~russian
		/// Устанавливает свойство Value в заданное значение
		/// </summary>
		/// <param name="value"></param>
		public virtual UInt32 Value
		{
			// The setter only forwards the value with a null password; the class declares no
			// getter here, so reading Value depends on the rest of this partial class.
			set
			{
				// The (string) cast picks the string-password overload of SetValue, because a bare
				// null would be ambiguous against the Byte[] overload.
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
		[Obsolete("Verify without specifying password is deprecated")]
		[return: MarshalAs(UnmanagedType.U1)]
		public bool Verify()
		{
			// A null password goes to the string overload; whether the key accepts that depends on
			// how the object's password was set.
			return Verify((string)null);
		}
		/// <summary>
		/// \~english
		/// Sets "get option for this TEOS application" to always return SUCCESS in <code>DataObject::GetValue</code>.
		/// \~russian
		/// </summary>
		[Obsolete("Unlimited without specifying password is deprecated")]
		public void Unlimited()
		{
			// The cast to string resolves the choice between the string and Byte[] password
			// overloads of Unlimited.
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
			// A one-day step; the Byte[] password is passed on unchanged, so a null array reaches
			// the two-argument overload as null.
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
		[Obsolete("Inc without specifying password is deprecated")]
		public void Inc(UInt32 days)
		{
			// The day count is forwarded as is; zero or a count past the stored value is left to
			// the two-argument overload and the key to handle.
			Inc(days, (string)null);
		}
		/// <summary>
		/// \~english
		/// Increases the property DaysCount by one day and decreases the property Value by one day
		/// \~russian
		/// </summary>
		[Obsolete("Inc without specifying password is deprecated")]
		public void Inc()
		{
			// Same as Inc(1) with no password; kept only for obsolete callers.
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
			// A one-day step in the opposite direction to Inc, with the password passed through.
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
		[Obsolete("Dec without specifying password is deprecated")]
		public void Dec(UInt32 days)
		{
			// The (string) cast is needed because null alone could match both the string and
			// Byte[] overloads of Dec.
			Dec(days, (string)null);
		}
		/// <summary>
		/// \~english
		/// Decrements the property DaysCount by one day and increments the property Value by one day
		/// \~russian
		/// </summary>
		[Obsolete("Dec without specifying password is deprecated")]
		public void Dec()
		{
			// Same as Dec(1) with no password; kept only for obsolete callers.
			Dec(1, (string)null);
		}
		/// <summary>
		/// \~english
		/// Clears DataObject - sets its value to 0, clears hashes.
		/// \~russian
		/// Очищает объект - устанавливает его значение в 0, очищает хэши
		/// </summary>
		[Obsolete("Clear without specifying password is deprecated")]
		public void Clear()
		{
			// Clearing resets the value and hashes, so a null password only works on objects that
			// accept it.
			Clear((string)null);
		}

		#region Private types
		/// <summary>
		/// These delegates match the overloads one to one, so a changed parameter list must also
		/// change the matching delegate, or any marshalled call built from it breaks.
		/// </summary>
		private delegate void __tc_ClearByte_deleg(Byte[] password);
		private delegate void __tc_Clear_deleg(string password);
		private delegate void __tc_DecByte_deleg(UInt32 days, Byte[] password);
		private delegate void __tc_Dec_deleg(UInt32 days, string password);
		private delegate UInt32 __tc_GetValue_deleg();
		private delegate void __tc_IncByte_deleg(UInt32 days, Byte[] password);
		private delegate void __tc_Inc_deleg(UInt32 days, string password);
		private delegate void __tc_SetValueByte_deleg(UInt32 value, Byte[] password);
		private delegate void __tc_SetValue_deleg(UInt32 value, string password);
		private delegate void __tc_UnlimitedByte_deleg(Byte[] password);
		private delegate void __tc_Unlimited_deleg(string password);
		/// <summary>
		/// U1 marshals the bool as a single byte instead of the default four-byte Win32 BOOL.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_VerifyByte_deleg(Byte[] password);
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_Verify_deleg(string password);
		#endregion
	 }
}
