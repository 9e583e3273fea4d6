using System;

namespace CBIOS4NET
{
	/// <summary>
	/// \~english
	/// Run counter data object class
	/// \~russian
	/// Класс для работы с объектом "Run counter"
	/// </summary>
	public partial class DataObjectRunCounter : DataObject
	{
		/// <summary>
		/// \~english
		/// Initializes Time left data object interface
		/// 
		/// \~russian
		/// </summary>
		/// <param name="handle">\~english Handle to access TEOS \~russian Дескриптор доступа к TEOS</param>
		/// <param name="ram">\~english The RAM number where the data object is located \~russian Номер RAM-области, где находится объект данных</param>
		/// <param name="offset">\~english Offset in BYTEs from RAM beginning \~russian Смещение в байтах от начала RAM-области</param>
		public DataObjectRunCounter(UInt32 handle, RAM ram, UInt32 offset): base(handle, ram, DataObjectType.DORunCounter, offset) {}

		/// <summary>
		/// \~english
		/// Sets the property Value as the specified one
		/// \~russian
		/// Устанавливает свойство Value в заданное значение
		/// </summary>
		/// <param name="value"></param>
		public virtual UInt32 Value 
		{ 
			// The counter value is sent with a null password; the class shows no getter.
			set
			{ 
				// The cast selects the string-password overload and avoids an ambiguous call.
				SetValue(value, (string)null);
			} 
		}
		/// <summary>
		/// \~english
		/// Sets "get option for this TEOS application" to always return SUCCESS in DataObject::GetValue
		/// 
		/// \~russian
		/// Устанавливает опцию "Устанавливает 'get option' для приложения TEOS в UNLIMITED"
		/// </summary>
		[Obsolete("Unlimited without specifying password is deprecated")]
		public void Unlimited()
		{
			// The null password goes through the string overload of Unlimited.
			Unlimited((string)null);
		}
		/// <summary>
		/// \~english
		/// Increases the property Value by one
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Inc(Byte[] password)
		{
			// A one-run step, with the password passed through.
			Inc(1, password);
		}
		/// <summary>
		/// \~english
		/// Increases the property Value by one
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Inc(string password)
		{
			Inc(1, password);
		}

		/// <summary>
		/// \~english
		/// Increases the property Value by one
		/// \~russian
		/// </summary>
		/// <param name="counter"></param>
		[Obsolete("Inc without specifying password is deprecated")]
		public void Inc(UInt32 counter)
		{
			// The count is forwarded with no password; zero or large counts are not checked here.
			Inc(counter, (string)null);
		}

		/// <summary>
		/// \~english
		/// Increases the property Value by one
		/// \~russian
		/// </summary>
		[Obsolete("Inc without specifying password is deprecated")]
		public void Inc()
		{
			// Same as Inc(1) with no password.
			Inc(1, (string)null);
		}
		/// <summary>
		/// \~english
		/// Decrements the property Value by one
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Dec(Byte[] password)
		{
			// A one-run step in the direction opposite to Inc.
			Dec(1, password);
		}
		/// <summary>
		/// \~english
		/// Decrements the property Value by one
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Dec(string password)
		{
			Dec(1, password);
		}
		/// <summary>
		/// \~english
		/// Decrements the property Value by one
		/// \~russian
		/// </summary>
		/// <param name="counter"></param>
		[Obsolete("Dec without specifying password is deprecated")]
		public void Dec(UInt32 counter)
		{
			// The count is forwarded with no password through the string overload.
			Dec(counter, (string)null);
		}
		/// <summary>
		/// \~english
		/// Decrements the property Value by one
		/// \~russian
		/// </summary>
		[Obsolete("Dec without specifying password is deprecated")]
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
		[Obsolete("Clear without specifying password is deprecated")]
		public void Clear()
		{ 
			// The counter and its hashes are reset with a null password.
			Clear((string)null);
		}
		#region Private types
		/// <summary>
		/// This class declares no Verify delegates; run counters have no Verify method here.
		/// </summary>
		private delegate void __tc_ClearByte_deleg(Byte[] password);
		private delegate void __tc_Clear_deleg(string password);
		private delegate void __tc_DecByte_deleg(UInt32 counter, Byte[] password);
		private delegate void __tc_Dec_deleg(UInt32 counter, string password);
		private delegate UInt32 __tc_GetValue_deleg();
		private delegate void __tc_IncByte_deleg(UInt32 counter, Byte[] password);
		private delegate void __tc_Inc_deleg(UInt32 counter, string password);
		private delegate void __tc_SetValueByte_deleg(UInt32 value, Byte[] password);
		private delegate void __tc_SetValue_deleg(UInt32 value, string password);
		private delegate void __tc_UnlimitedByte_deleg(Byte[] password);
		private delegate void __tc_Unlimited_deleg(string password);
		#endregion
	 }
}
