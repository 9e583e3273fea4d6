using System;
using System.Text;
using System.Windows.Forms;

namespace CBIOS4NET.RFP
{
	/// <summary>
	/// \~english
	/// Base activation step
	/// \~russian
	/// Базовый шаг активации
	/// </summary>
	public abstract class ActivationRecordStep
	{
		#region Private fields
		/// <summary>
		/// The fields are internal so the record builder can read a step's type, action, parameter
		/// and place without public accessors.
		/// </summary>
		internal DataObjectType _doType;
		internal ActionType _actionType;
		internal UInt32 _handle;
		/// <summary>
		/// A step-specific parameter: memory steps store the inner offset here, and date steps
		/// reset it to 0.
		/// </summary>
		internal UInt32 _dwParameter;
		internal RAM _ram;
		internal UInt32 _offset;
		#endregion
		#region Public properties
		/// <summary>
		/// 
		/// </summary>
		internal abstract Byte[] Data { get; }
		/// <summary>
		/// 
		/// </summary>
		public virtual UInt32 Handle
		{
			set { _handle = value; }
			get { return _handle; }
		}
		/// <summary>
		///
		/// </summary>
		public virtual UInt32 Offset
		{
			set { _offset = value; }
			get { return _offset; }
		}
		/// <summary>
		///
		/// </summary>
		public virtual RAM RamNumber
		{
			set { _ram = value; }
			get { return _ram; }
		}
		#endregion
		#region Public methods
		/// <summary>
		/// 
		/// </summary>
		public ActivationRecordStep() { }
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "Expiration date"
	/// \~russian
	/// Шаг записи активации "Конечная дата"
	/// </summary>
	public class StepExpirationDate : ActivationRecordStep
	{
		#region Private fields
		/// <summary>
		/// Only one of these is meaningful at a time: _date for DO_SET, _days for the other
		/// actions.
		/// </summary>
		private DateTime _date;
		private UInt32? _days;
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Sets or gets the date of expiration
		/// \~russian
		/// Устанавливает/возвращает дату истечения
		/// </summary>
		public virtual DateTime ExpirationDate
		{
			get { return _date; }
			set
			{
				// A fixed date is only valid when the step sets the value; relative actions use
				// DaysCount.
				if (_actionType != ActionType.DO_SET)
				{
					throw new System.ArgumentException("Use of ExpirationDate property is allowed with Action = ActionType.DO_SET only.");
				}
				_date = value;
			}
		}
		/// <summary>
		/// \~english
		/// Sets or gets the relative days count
		/// \~russian
		/// </summary>
		public virtual UInt32? DaysCount
		{
			get { return _days; }
			set
			{
				// A day count is accepted for any action except DO_SET, the opposite of
				// ExpirationDate.
				if (_actionType != ActionType.DO_SET)
				{
					_days = value;
				}
				else
				{
					throw new System.ArgumentException("illegal");
				}
			}
		}
		/// <summary>
		/// \~english
		/// Sets or gets operation
		/// \~russian
		/// Устанавливает/возвращает тип операции
		/// </summary>
		public virtual ActionType Action
		{
			set
			{
				// Changing the action resets the unused field, so switching modes leaves no stale
				// value: 0 days for DO_SET, the current time otherwise.
				if (value == ActionType.DO_SET)
				{
					_days = 0;
				}
				else
				{
					_date = DateTime.Now;
				}
				// The field is assigned after the reset, so the property setters checked
				// afterwards see the new action.
				_actionType = value;
			}
			get { return _actionType; }
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				Byte[] bytes;
				if (Action == ActionType.DO_SET)
				{
					// A fixed en-GB format with English month names keeps the text the same
					// whatever the machine culture; for example the text could be "05 Mar 2025",
					// 11 ASCII bytes.
					string dateString = ExpirationDate.ToString("dd MMM yyyy", new System.Globalization.CultureInfo("en-GB", true));
					bytes = Encoding.ASCII.GetBytes(dateString);
					// For a fixed date the parameter is reset to 0 each time Data is read.
					_dwParameter = 0;
				}
				else
					if (_days != null)
					{
						bytes = BitConverter.GetBytes((UInt32)_days);
					}
					else
					{
						bytes = new Byte[0];
					}
				return bytes;
			}
		}
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "Expiration date - number of days"
	/// \~russian
	/// Шаг записи активации "Конечная дата - количество дней"
	/// </summary>
	public class StepNumberOfDays : ActivationRecordStep
	{
		#region Private fields
		private UInt32 _days;
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Sets value
		/// \~russian
		/// Устанавливает значение
		/// </summary>
		public virtual UInt32 Value
		{
			get { return _days; }
			set { _days = value; }
		}
		/// <summary>
		/// \~english
		/// Sets action type
		/// \~russian
		/// Устанавливает тип операции
		/// </summary>
		public virtual ActionType Action
		{
			set { _actionType = value; }
			get { return _actionType; }
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				byte[] bytes;
				{
					// Always 4 bytes in the machine's byte order, which is little-endian on x86,
					// whatever the action.
					bytes = BitConverter.GetBytes(_days);
				}
				return bytes;
			}
		}
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "time allowed".
	/// \~russian
	/// Шаг записи активации "Разрешенное время работы"
	/// </summary>
	public class StepTimeAllowed : ActivationRecordStep
	{
		#region Private fields
		private UInt32 _time;
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Gets or sets the value
		/// \~russian
		/// Устанавливает/возвращает значение
		/// </summary>
		public virtual UInt32 Value
		{
			get { return _time; }
			set { _time = value; }
		}
		/// <summary>
		/// \~english
		/// Gets or sets the action type
		/// \~russian
		/// Устанавливает/возвращает тип операции
		/// </summary>
		public virtual ActionType Action
		{
			set { _actionType = value; }
			get { return _actionType; }
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				byte[] bytes;
				{
					// The time is sent as 4 bytes, with no unit conversion here.
					bytes = BitConverter.GetBytes(_time);
				}
				return bytes;
			}
		}
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "Run counter".
	/// \~russian
	/// Шаг записи активации "Счетчик запуска"
	/// </summary>
	public class StepRunCounter : ActivationRecordStep
	{
		#region Private fields
		private UInt32 _counter;
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Gets or sets the value of run counter
		/// \~russian
		/// Устанаваливает/возвращает значение счетчика запусков
		/// </summary>
		public virtual UInt32 Value
		{
			get { return _counter; }
			set { _counter = value; }
		}
		/// <summary>
		/// \~english
		/// Gets or sets the activation type
		/// \~russian
		/// Устанавливает/возвращает тип операции
		/// </summary>
		public virtual ActionType Action
		{
			set
			{
				// Run counters reject DO_VERIFY; every other action is accepted without a check.
				if (value == ActionType.DO_VERIFY)
				{
					throw new System.ArgumentException("Not allowed");
				}
				_actionType = value;
			}
			get { return _actionType; }
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				byte[] bytes;
				{
					// The counter is sent as 4 bytes in machine byte order.
					bytes = BitConverter.GetBytes(_counter);
				}
				return bytes;
			}
		}
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "Offset in TEOS dword RAM region".
	/// \~russian
	/// Шаг записи активации "?? офсет в ОЗУ DWORD"
	/// </summary>
	public class StepDWORD : ActivationRecordStep
	{
		#region Private fields
		private UInt32 _value;
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Gets or sets the dword value
		/// \~russian
		/// Устанавливает/возвращает значение dword
		/// </summary>
		public virtual UInt32 Value
		{
			get { return _value; }
			set { _value = value; }
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				byte[] bytes;
				{
					// The DWORD is sent as 4 bytes; this step has no Action property, so
					// _actionType stays at its default.
					bytes = BitConverter.GetBytes(_value);
				}
				return bytes;
			}
		}
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "Password hash".
	/// \~russian
	/// Шаг записи активации "Хэш пароля"
	/// </summary>
	public class StepPasswordHash : ActivationRecordStep
	{
		#region Private fields
		private string _password;
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Gets or sets hash value
		/// \~russian
		/// Устанавливает/возвращает значение хэша
		/// </summary>
		public virtual string Value
		{
			get { return _password; }
			set { _password = value; }
		}
		/// <summary>
		/// \~english
		/// Gets or sets the action type
		/// \~russian
		/// Устанавливает/возвращает тип операции
		/// </summary>
		public virtual ActionType Action
		{
			set
			{
				// Only set and verify apply to a password hash; anything else throws and the
				// earlier action is kept.
				if (value == ActionType.DO_SET || value == ActionType.DO_VERIFY) _actionType = value; else throw new System.ArgumentException("Not allowed");
			}
			get { return _actionType; }
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				// The text is sent as ASCII, so characters outside ASCII become '?'; a null Value
				// makes GetBytes throw.
				Byte[] bytes = Encoding.ASCII.GetBytes(_password);
				return bytes;
			}
		}
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "Application path hash".
	/// \~russian
	/// Шаг записи активации "Хэш пути приложения"
	/// </summary>
	public class StepAppNameHash : ActivationRecordStep
	{
		#region Private fields
		private string _path;
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Gets or sets the hash value
		/// \~russian
		/// Устанавливает/возвращает значение хэша
		/// </summary>
		public virtual string Value
		{
			get { return _path; }
			set { _path = value; }
		}
		/// <summary>
		/// \~english
		/// Gets or sets the action type
		/// \~russian
		/// Устанавливает/возвращает тип операции
		/// </summary>
		public virtual ActionType Action
		{
			set
			{
				// Only set and verify are accepted, as for the password hash step.
				if (value == ActionType.DO_SET || value == ActionType.DO_VERIFY) _actionType = value; else throw new System.ArgumentException("Not allowed");
			}
			get { return _actionType; }
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				// The path is sent as ASCII text, so non-ASCII characters in a path are lost; a
				// null Value throws.
				Byte[] bytes = Encoding.ASCII.GetBytes(_path);
				return bytes;
			}
		}
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "Application CRC32".
	/// \~russian
	/// Шаг записи активации "CRC32 приложения"
	/// </summary>
	public class StepAppCRC : ActivationRecordStep
	{
		#region Private fields
		private string _path;
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Gets or sets the application path
		/// \~russian
		/// Устанавливает/возвращает путь приложения
		/// </summary>
		public virtual string Value
		{
			get { return _path; }
			set { _path = value; }
		}
		/// <summary>
		/// \~english
		/// Gets or sets the action type
		/// \~russian
		/// Устанавливает/возвращает тип операции
		/// </summary>
		public virtual ActionType Action
		{
			set
			{
				// Only set and verify are accepted for a CRC step.
				if (value == ActionType.DO_SET || value == ActionType.DO_VERIFY) _actionType = value; else throw new System.ArgumentException("Not allowed");
			}
			get { return _actionType; }
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				// The payload is the path as ASCII, not a CRC; a null path throws.
				Byte[] bytes = Encoding.ASCII.GetBytes(_path);
				return bytes;
			}
		}
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "Memory".
	/// \~russian
	/// Шаг записи активации "Блок памяти"
	/// </summary>
	public class StepMemory : ActivationRecordStep
	{
		#region Private fields
		private Byte[] _memory;
		private UInt32 _internalOffset;
		#endregion
		#region Public metods
		/// <summary>
		/// \~english
		/// Sets memory
		/// </summary>
		/// <param name="value"></param>
		/// <param name="offset"></param>
		public void SetMemory(Byte[] value, UInt32 offset)
		{
			_memory = value;
			// The internal offset goes into _dwParameter; _internalOffset is not written by either
			// overload.
			_dwParameter = offset;
		}
		/// <summary>
		/// \~english
		/// Sets memory
		/// </summary>
		/// <param name="value"></param>
		public void SetMemory(Byte[] value)
		{
			_memory = value;
			_dwParameter = 0;
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				Byte[] bytes = _memory;
				// An empty or missing block is refused when the record is built, not when
				// SetMemory is called.
				if (bytes != null && bytes.Length > 0)
				{
					return bytes;
				}
				else
				{
					throw new System.ArgumentException("Memory data for StepMemory is not specified.");
				}
			}
		}
		#endregion
	}
	/// <summary>
	/// \~english
	/// Record step "Network licence".
	/// \~russian
	/// Шаг записи активации "Сетевая лицензия"
	/// </summary>
	public class StepNetLicence : ActivationRecordStep
	{
		#region Private fields
		private UInt32 _licences;
		#endregion
		#region Public properties
		/// <summary>
		/// \~english
		/// Gets or sets the number of licences
		/// \~russian
		/// Устанавливает/возвращает количество лицензий
		/// </summary>
		public virtual UInt32 Licences
		{
			get { return _licences; }
			set { _licences = value; }
		}
		/// <summary>
		/// \~english
		/// Gets or sets the action type
		/// \~russian
		/// Устанавливает/возвращает тип операции
		/// </summary>
		public virtual ActionType Action
		{
			set
			{
				// Licence steps allow set, clear, unlimited and increment; decrement and verify
				// throw.
				switch (value)
				{
					case ActionType.DO_SET:
					case ActionType.DO_CLEAR:
					case ActionType.DO_UNLIMITED:
					case ActionType.DO_INC:
						_actionType = value;
						break;
					default:
						throw new System.ArgumentException("Not allowed");
				}
			}
			get { return _actionType; }
		}
		#endregion
		#region Internal properties
		/// <summary>
		/// 
		/// </summary>
		internal override Byte[] Data
		{
			get
			{
				Byte[] bytes;
				{
					// The licence count is sent as 4 bytes for every action, including clear and
					// unlimited, where its value may not matter.
					bytes = BitConverter.GetBytes(_licences);
				}
				return bytes;
			}
		}
		#endregion
	}
}
