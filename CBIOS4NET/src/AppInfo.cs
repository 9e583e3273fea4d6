/*
 * Holds an application id and three RAM values, all set by the constructor and read through
 * virtual get-only properties. The fields are protected so that the derived Partition can zero
 * them again in Disconnect.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;

namespace CBIOS4NET {
	public class AppInfo {
		protected UInt16 _appId;
		protected UInt16 _ram1;
		protected UInt16 _ram2;
		protected UInt16 _ram3;


		// Methods
		public AppInfo(UInt16 appId, UInt16 ram1, UInt16 ram2, UInt16 ram3) {
			this._appId = appId;
			this._ram1 = ram1;
			this._ram2 = ram2;
			this._ram3 = ram3;
		}

		// Properties
		public virtual UInt16 AppId {
			get {
				return this._appId;
			}
		}

		public virtual UInt16 RAM1 {
			get {
				return this._ram1;
			}
		}

		public virtual UInt16 RAM2 {
			get {
				return this._ram2;
			}
		}

		public virtual UInt16 RAM3 {
			get {
				return this._ram3;
			}
		}
	}
}
