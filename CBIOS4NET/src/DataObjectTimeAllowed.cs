using System;
using System.Runtime.InteropServices;

namespace CBIOS4NET
{
	/// <summary>
	/// \~english
	/// Time left data object class
	/// \~russian
	/// Класс для работы с объектом "Time allowed"
	/// </summary>
	public partial class DataObjectTimeAllowed : DataObject
	{
		/// <summary>
		/// \~english
		/// Initializes Time left data object interface
		///
		/// \~russian
		/// </summary>
		/// <param name="handle">\~english Handle to access TLBOS \~russian Дескриптор доступа к TLBOS</param>
		/// <param name="ram">\~english The RAM number where the data object is located \~russian Номер RAM-области, где находится объект данных</param>
		/// <param name="offset">\~english Offset in BYTEs from RAM beginning \~russian Смещение в байтах от начала RAM-области</param>
		public DataObjectTimeAllowed(UInt32 handle, RAM ram, UInt32 offset): base(handle, ram, DataObjectType.DOTimeAllowed, offset) {}

		/// <summary>
		/// \~english
		/// Sets the property Value as the specified one
		/// \~russian
		/// Устанавливает свойство Value в заданное значение
		/// </summary>
		/// <param name="value"></param>
		public virtual UInt32 Value 
		{ 
			// The value is a time in seconds and is sent with a null password; no getter is
			// declared here.
			set 
			{ 
				// The (string) cast resolves the choice between the string and Byte[] overloads of
				// SetValue.
				SetValue(value, (string)null);
			} 
		}
		/// <summary>
		/// \~english
		/// Verifies if the property Value is equals to the value specified
		/// \~russian
		/// Проверяет, равно ли свойство Value заданному в параметрах значению
		/// </summary>
		/// <returns></returns>
		[Obsolete("Verify without specifying password is deprecated")]
		[return: MarshalAs(UnmanagedType.U1)]
		public bool Verify(UInt32 seconds)
		{
			// The seconds are compared with the stored value using a null password.
			return Verify(seconds, (string)null);
		}
		/// <summary>
		/// \~english
		/// Sets "get option for this TLBOS application" to always return SUCCESS in DataObject::GetValue
		/// 
		/// \~russian
		/// Устанавливает опцию "Устанавливает 'get option' для приложения TLBOS в UNLIMITED"
		/// </summary>
		[Obsolete("Unlimited without specifying password is deprecated")]
		public void Unlimited()
		{
			// The null password goes through the string overload of Unlimited.
			Unlimited((string)null);
		}
		/// <summary>
		/// \~english
		/// Increases the property Value by one second
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Inc(Byte[] password)
		{
			// A one-second step, with the password passed through.
			Inc(1, password);
		}
		/// <summary>
		/// \~english
		/// Increases the property Value by one second
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Inc(string password)
		{
			Inc(1, password);
		}
		/// <summary>
		/// \~english
		/// Increases the property Value by one second
		/// \~russian
		/// </summary>
		/// <param name="seconds"></param>
		[Obsolete("Inc without specifying password is deprecated")]
		public void Inc(UInt32 seconds)
		{
			// The seconds are forwarded with no password; range checks are left to the key.
			Inc(seconds, (string)null);
		}
		/// <summary>
		/// \~english
		/// Increases the property Value by one second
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
		/// Decrements the property Value by one second
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Dec(Byte[] password)
		{
			// A one-second step in the direction opposite to Inc.
			Dec(1, password);
		}
		/// <summary>
		/// \~english
		/// Decrements the property Value by one second
		/// \~russian
		/// </summary>
		/// <param name="password"></param>
		public void Dec(string password)
		{
			Dec(1, password);
		}
		/// <summary>
		/// \~english
		/// Decrements the property Value by one second
		/// \~russian
		/// </summary>
		/// <param name="seconds"></param>
		[Obsolete("Dec without specifying password is deprecated")]
		public void Dec(UInt32 seconds)
		{
			// The seconds are forwarded with no password through the string overload.
			Dec(seconds, (string)null);
		}
		/// <summary>
		/// \~english
		/// Decrements the property Value by one second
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
			// The key must be called on the thread that owns _tc, so calls from other threads are
			// sent there and this method returns at once.
			if ( _tc.InvokeRequired ) 
			{ 
				// The marshalled call passes a single null password argument to a delegate that
				// takes one string.
				_tc.Invoke(new __tc_Clear_deleg(Clear), new object[] { null });
				return;
			} 
			// Zero is passed where the other overloads pass a password; a failure code from the
			// key is turned into an exception by Verify.
			CBIOSException.Verify(TEOS_DoClear(_handle, 0));
		}

		#region Private types
		/// <summary>
		/// These delegates must match the overloads, including the seconds argument on the Verify
		/// delegates.
		/// </summary>
		private delegate void __tc_ClearByte_deleg(Byte[] password);
		private delegate void __tc_Clear_deleg(string password);
		private delegate void __tc_DecByte_deleg(UInt32 seconds, Byte[] password);
		private delegate void __tc_Dec_deleg(UInt32 seconds, string password);
		private delegate UInt32 __tc_GetValue_deleg();
		private delegate void __tc_IncByte_deleg(UInt32 seconds, Byte[] password);
		private delegate void __tc_Inc_deleg(UInt32 seconds, string password);
		private delegate void __tc_SetValueByte_deleg(UInt32 value, Byte[] password);
		private delegate void __tc_SetValue_deleg(UInt32 value, string password);
		private delegate void __tc_UnlimitedByte_deleg(Byte[] password);
		private delegate void __tc_Unlimited_deleg(string password);
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_VerifyByte_deleg(UInt32 seconds, Byte[] password);
		[return: MarshalAs(UnmanagedType.U1)]
		private delegate bool __tc_Verify_deleg(UInt32 seconds, string password);
		#endregion
	}
}
