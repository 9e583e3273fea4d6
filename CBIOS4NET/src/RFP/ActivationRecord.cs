using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Windows.Forms;

namespace CBIOS4NET.RFP
{
	/// <summary>
	/// \~english
	/// <para>Definition of Activation Request Packet, the base for new one.</para>
	/// <para>This class implements IList<ActivationRecordStep> Interface</para>
	/// <para>
	/// Example:
	/// </para>
	/// <code>
	/// ActivationRecord rec = new ActivationRecord(ThreadCade._wThreadAppId, levels);
	/// rec.Add(new StepExpirationDate() { DaysCount = 10000, Offset = 0, RamNumber = RAM.RAM2 });
	/// rec.Add(new StepRunCounter() { Action = ActionType.DO_INC, Offset = 0, Value = 10000, RamNumber = RAM.RAM2 });
	/// rec.Add(new StepDWORD() { Value = 12345, Offset = 4, RamNumber = RAM.RAM2 });
	/// rec.Add(new StepPasswordHash() { Action = ActionType.DO_SET, Value = "new password", RamNumber = RAM.RAM2, Offset = 12 });
	/// rec.Add(new StepAppNameHash() { Action = ActionType.DO_SET, Value = _thread.GetModuleFileName(), RamNumber = RAM.RAM2, Offset = 32 });
	/// rec.Add(new StepAppCRC() { Action = ActionType.DO_SET, Value = @"c:\Data\Projects\Hasp\DemoSamples\net\thCS\bin\Debug\thNET.exe", RamNumber = RAM.RAM2, Offset = 76 });
	/// rec.Add(new StepNetLicence() { Action = ActionType.DO_SET, Licences = 20, Offset=156, RamNumber = RAM.RAM2 });
	/// rec.Add(new StepMemory() { RamNumber = RAM.ROM, Offset = 228, _dwParameter = 0 });
	/// </code>
	/// \~russian
	/// <para>Описание пакета запроса активации, основание для новых</para>
	/// <para>Этот класс реализует интерфейс IList<ActivationRecordStep> </para> 
	/// <para>
	/// Пример:
	/// </para>
	/// <code>
	/// ActivationRecord rec = new ActivationRecord(ThreadCade._wThreadAppId, levels);
	/// rec.Add(new StepExpirationDate() { DaysCount = 10000, Offset = 0, RamNumber = RAM.RAM2 });
	/// rec.Add(new StepRunCounter() { Action = ActionType.DO_INC, Offset = 0, Value = 10000, RamNumber = RAM.RAM2 });
	/// rec.Add(new StepDWORD() { Value = 12345, Offset = 4, RamNumber = RAM.RAM2 });
	/// rec.Add(new StepPasswordHash() { Action = ActionType.DO_SET, Value = "new password", RamNumber = RAM.RAM2, Offset = 12 });
	/// rec.Add(new StepAppNameHash() { Action = ActionType.DO_SET, Value = _thread.GetModuleFileName(), RamNumber = RAM.RAM2, Offset = 32 });
	/// rec.Add(new StepAppCRC() { Action = ActionType.DO_SET, Value = @"c:\Data\Projects\Hasp\DemoSamples\net\thCS\bin\Debug\thNET.exe", RamNumber = RAM.RAM2, Offset = 76 });
	/// rec.Add(new StepNetLicence() { Action = ActionType.DO_SET, Licences = 20, Offset=156, RamNumber = RAM.RAM2 });
	/// rec.Add(new StepMemory() { RamNumber = RAM.ROM, Offset = 228, _dwParameter = 0 });
	/// </code>
	/// </summary>
	public class ActivationRecord : ICollection<ActivationRecordStep>
	{
		#region Private fields
		/// <summary>
		/// Steps are kept in insertion order, which is the order they are enumerated in.
		/// </summary>
		private List<ActivationRecordStep> _recordSteps;
		private UInt16 _wAppId;
		#endregion
		#region Public methods
		/// <summary>
		/// \~english
		/// Initializes new instance of ActivationRecord class
		/// \~russian
		/// </summary>
		/// <param name="wAppId">\~english Reference application Id \~russian Id приложения-источника</param>
		/// <param name="steps">\~english Steps, compatible with ActivationRecordStep interface \~russian интерфейс шагов должен быть совместим с ActivationRecordStep</param>
		public ActivationRecord(UInt16 wAppId, IEnumerable<ActivationRecordStep> steps)
		{
			// The steps are copied into a new list, so later changes to the source collection
			// don't affect the record; a null source throws.
			_recordSteps = new List<ActivationRecordStep>(steps);
			_wAppId = wAppId;
		}
		/// <summary>
		/// \~english
		/// Initializes new instance of ActivationRecord class
		/// \~russian
		/// </summary>
		public ActivationRecord()
		{
			// This constructor leaves the application id at 0 until AppId is set.
			_recordSteps = new List<ActivationRecordStep>();
		}
		#endregion
		#region Public properties
		public virtual UInt16 AppId
		{
			get { return _wAppId; }
			set { _wAppId = value; }
		}
		#endregion
		#region Public methods
		/// <summary>
		/// 
		/// </summary>
		/// <param name="index"></param>
		/// <returns></returns>
		public ActivationRecordStep this[int index]
		{
			// Only a getter is given; steps are replaced by Remove and Add, which changes their
			// order.
			get { return _recordSteps[index]; }
		}
		#endregion
		#region ICollection<ActivationRecordStep> Members
		public virtual void Add(ActivationRecordStep item)
		{
			// Nulls and duplicates are accepted without a check; they would be enumerated like any
			// other step.
			_recordSteps.Add(item);
		}
		public virtual void Clear()
		{
			_recordSteps.Clear();
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public virtual bool Contains(ActivationRecordStep item)
		{
			// Contains and Remove use reference equality, since steps don't override Equals.
			return _recordSteps.Contains(item);
		}
		public virtual void CopyTo(ActivationRecordStep[] array, int arrayIndex)
		{
			_recordSteps.CopyTo(array, arrayIndex);
		}
		public virtual int Count
		{
			get { return _recordSteps.Count; }
		}
		/// <summary>
		/// Always false; the record can be changed at any time.
		/// </summary>
		public virtual bool IsReadOnly
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get { return false; }
		}
		[return: MarshalAs(UnmanagedType.U1)]
		public virtual bool Remove(ActivationRecordStep item)
		{
			return _recordSteps.Remove(item);
		}
		#endregion
		#region IEnumerable<ActivationRecordStep> Members

		public virtual IEnumerator<ActivationRecordStep> GetEnumerator()
		{
			return _recordSteps.GetEnumerator();
		}
		#endregion
		#region IEnumerable Members
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}
		#endregion
	}

	/// <summary>
	/// \~english
	/// <para>Basic definition for SetUpdate method</para>
	/// <para>Contains fields to resize RAM</para>
	/// </summary>
	[DefaultMember("Item")]
	public class ActivationRecordEx : ActivationRecord
	{
		#region Private fields
		/// <summary>
		/// The default is 0, not 0xFFFFFFFF, so a size that isn't set is sent as 0 rather than as
		/// "no change".
		/// </summary>
		private UInt32 _newRam1Size, _newRam2Size, _newRam3Size;
		/// <summary>
		/// Null means the current RAM size isn't checked; any value, including 0, is checked.
		/// </summary>
		private UInt32? _checkRam1Size, _checkRam2Size, _checkRam3Size;
		private ActivationRecordUpdateMode _mode;
		#endregion
		#region Public methods
		/// <summary>
		/// \~english
		/// Initializes new instance of ActivationRecordEx class
		/// </summary>
		public ActivationRecordEx() : base()
		{
			// A new record starts in Update mode.
			_mode = ActivationRecordUpdateMode.Update;
		}
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Get/Set TEOS update mode
		/// </summary>
		public virtual ActivationRecordUpdateMode UpdateMode
		{
			get { return _mode; }
			set { _mode = value; }
		}
		/// <summary>
		/// \~english
		/// Gets or Sets new RAM1 size, if 0xFFFFFFFF then no changes needed. If minus, then reduce RAM1 size to 0xFFFFFFFF + 1 - new_ram_1size.
		/// \~russian
		/// Устанавливает/возвращает новый размер RAM1, 0xFFFFFFFF - без изменений. Если минус, то уменьшает RAM1 с 0xFFFFFFFF + 1 - new_ram_1size.
		/// </summary>
		public virtual UInt32 NewRAM1Size { get { return _newRam1Size; } set { _newRam1Size = value; } }
		/// <summary>
		/// \~english
		/// Gets or Sets new RAM2 size, if 0xFFFFFFFF then no changes needed. If minus, then reduce RAM2 size to 0xFFFFFFFF + 1 - new_ram_1size.
		/// \~russian
		/// Устанавливает/возвращает новый размер RAM2, 0xFFFFFFFF - без изменений. Если минус, то уменьшает RAM2 с 0xFFFFFFFF + 1 - new_ram_1size.
		/// </summary>
		public virtual UInt32 NewRAM2Size { get { return _newRam2Size; } set { _newRam2Size = value; } }
		/// <summary>
		/// \~english
		/// Gets or Sets new RAM3 size, if 0xFFFFFFFF then no changes needed. If minus, then reduce RAM3 size to 0xFFFFFFFF + 1 - new_ram_1size.
		/// \~russian
		/// Устанавливает/возвращает новый размер RAM3, 0xFFFFFFFF - без изменений. Если минус, то уменьшает RAM3 с 0xFFFFFFFF + 1 - new_ram_1size.
		/// </summary>
		public virtual UInt32 NewRAM3Size { get { return _newRam3Size; } set { _newRam3Size = value; } }
		/// <summary>
		/// \~english
		/// Gets or Sets current RAM1 size to check, if null then checking is not needed.
		/// \~russian
		/// Устанавливает/возвращает новый размер RAM1 для проверки, если 0 - проверка не требуется
		/// </summary>
		public virtual UInt32? CheckRAM1Size { get { return _checkRam1Size; } set { _checkRam1Size = value; } }
		/// <summary>
		/// \~english
		/// Gets or sets current RAM2 size to check, if null then checking is not needed.
		/// \~russian
		/// 
		/// </summary>
		public virtual UInt32? CheckRAM2Size { get { return _checkRam2Size; } set { _checkRam2Size = value; } }
		/// <summary>
		/// \~english
		/// Gets or sets current RAM3 size to check, if null then checking is not needed.
		/// \~russian
		/// </summary>
		public virtual UInt32? CheckRAM3Size { get { return _checkRam3Size; } set { _checkRam3Size = value; } }
		#endregion
		#region Private fields
		#endregion
	}
}
