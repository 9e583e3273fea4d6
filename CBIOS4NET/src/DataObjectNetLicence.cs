using System;

namespace CBIOS4NET
{
	/// <summary>
	/// \~english
	/// Network licenses counter data object class
	/// \~russian
	/// Класс для работы с объектом "Количество сетевых лицензий"
	/// </summary>
	public partial class DataObjectNetLicence : DataObject
	{
		/// <summary>
		/// \~english
		/// Initializes network licence data object interface
		/// 
		/// \~russian
		/// </summary>
		/// <param name="handle">\~english Handle to access TLBOS \~russian Дескриптор доступа к TLBOS</param>
		/// <param name="ram">\~english The RAM number where the data object is located \~russian Номер RAM-области, где находится объект данных</param>
		/// <param name="offset">\~english Offset in BYTEs from RAM beginning \~russian Смещение в байтах от начала RAM-области</param>
		public DataObjectNetLicence(UInt32 handle, RAM ram, UInt32 offset) : base(handle, ram, DataObjectType.DONetLicence, offset) { }
		/// <summary>
		/// \~english
		/// Increases network licences count
		/// \~russian
		/// </summary>
		/// <param name="apw"></param>
		public void Inc(Byte[] apw)
		{
			// Adds one licence; the password is named apw here but is passed the same way.
			Inc(1, apw);
		}
		/// <summary>
		/// \~english
		/// Increases network licences count
		/// \~russian
		/// </summary>
		/// <param name="apw"></param>
		public void Inc(string apw)
		{
			// Adds one licence using the string password overload.
			Inc(1, apw);
		}
		#region Private types
		/// <summary>
		/// These delegates, unlike the others, have GetValue take a password, so the key asks for
		/// one to read the licence count.
		/// </summary>
		private delegate void __tc_ClearByte_deleg(Byte[] apw);
		private delegate void __tc_Clear_deleg(string apw);
		private delegate UInt32 __tc_GetValueByte_deleg(Byte[] apw);
		private delegate UInt32 __tc_GetValue_deleg(string apw);
		private delegate void __tc_IncByte_deleg(UInt32 counter, Byte[] password);
		private delegate void __tc_Inc_deleg(UInt32 counter, string password);
		private delegate void __tc_SetValueByte_deleg(UInt32 value, Byte[] apw);
		private delegate void __tc_SetValue_deleg(UInt32 value, string apw);
		private delegate void __tc_UnlimitedByte_deleg(Byte[] apw);
		private delegate void __tc_Unlimited_deleg(string apw);
		#endregion
	}
}
