using System;

namespace CBIOS4NET
{
	public unsafe partial class Cryptobox
	{
		/// <summary>
		/// Logs in to the box as administrator or user. A refused login throws CBIOSException.
		/// </summary>
		public bool Login(CryptoboxLoginType Type, string password) => Login(Type, Password(password));

		public bool Login(CryptoboxLoginType Type, byte[] password)
		{
			if (_tc.InvokeRequired)
				return (bool)_tc.Invoke(new __tc_LoginByte_deleg(Login), new object[] { Type, password });
			fixed (byte* p = Password(password))
				CBIOSException.Verify(Type == CryptoboxLoginType.Admin ? Module1.CBIOS_APWLogin(p) : Module1.CBIOS_UPWLogin(p));
			_loggedIn = true;
			return true;
		}

		/// <summary>Gets the network licences of the opened application.</summary>
		public RuleAppLicences GetAppLicences()
		{
			if (_tc.InvokeRequired)
				return (RuleAppLicences)_tc.Invoke(new __tc_GetAppLicences_deleg(GetAppLicences), new object[0]);
			uint local, net;
			CBIOSException.Verify(Module1.CBIOS_GetAppLicences(_wAppID, &local, &net));
			return new RuleAppLicences(0, (byte)net);
		}

		/// <summary>Gets the network licences of the opened application that are still free.</summary>
		public RuleAppLicences CheckAppLicences()
		{
			if (_tc.InvokeRequired)
				return (RuleAppLicences)_tc.Invoke(new __tc_CheckAppLicences_deleg(CheckAppLicences), new object[0]);
			uint local, net;
			CBIOSException.Verify(Module1.CBIOS_CheckAppLicence(_wAppID, &local, &net));
			return new RuleAppLicences(0, (byte)net);
		}

		public byte[] ReadRAM(RAM ram, int offset, int size, string password)
		{
			if (_tc.InvokeRequired)
				return (byte[])_tc.Invoke(new __tc_ReadRAM_deleg(ReadRAM), new object[] { ram, offset, size, password });
			byte[] data = new byte[size];
			fixed (byte* d = data, p = Password(password))
				CBIOSException.Verify(ram == RAM.RAM1 ? Module1.CBIOS_ReadRAM1((uint)offset, (uint)size, d, p)
					: ram == RAM.RAM2 ? Module1.CBIOS_ReadRAM2((uint)offset, (uint)size, d, p) : Module1.CBIOS_ReadRAM3((uint)offset, (uint)size, d, p));
			return data;
		}

		public void WriteRAM(RAM ram, byte[] data, int offset, string password)
		{
			if (_tc.InvokeRequired)
			{
				_tc.Invoke(new __tc_WriteRAM_deleg(WriteRAM), new object[] { ram, data, offset, password });
				return;
			}
			fixed (byte* d = data, p = Password(password))
				CBIOSException.Verify(ram == RAM.RAM1 ? Module1.CBIOS_WriteRAM1((uint)offset, (uint)data.Length, d, p)
					: ram == RAM.RAM2 ? Module1.CBIOS_WriteRAM2((uint)offset, (uint)data.Length, d, p) : Module1.CBIOS_WriteRAM3((uint)offset, (uint)data.Length, d, p));
		}
	}

	public unsafe partial class Partition
	{
		/// <summary>
		/// Connects the partition to an opened box: its data objects get their references in the
		/// box's application area. False when it is connected already.
		/// </summary>
		public bool Connect(Cryptobox box)
		{
			ThreadContext tc = box._tc;
			if (tc.InvokeRequired)
				return (bool)tc.Invoke(new __tc_Connect_deleg(Connect), new object[] { box });
			if (_isConnected)
				return false;
			_tc = tc;
			CBIOSException.Verify(Module1.TEOS_DoClearReferences());
			foreach (DataObject item in _DOList)
			{
				item._tc = tc;
				CreateRef(item);
			}
			_appId = box._wAppID;
			BoxRAMSize ram = box.MemorySize;
			_ram1 = (ushort)ram.RAM1;
			_ram2 = (ushort)ram.RAM2;
			_ram3 = (ushort)ram.RAM3;
			_isConnected = true;
			return true;
		}

		/// <summary>The map of the partition's data-object references, as the driver saves it.</summary>
		public byte[] Save()
		{
			if (_tc.InvokeRequired)
				return (byte[])_tc.Invoke(new __tc_Save_deleg(Save), new object[0]);
			uint size = 0;
			CBIOSException.Verify(Module1.TEOS_DoSaveMap(null, &size));
			byte[] map = new byte[size];
			fixed (byte* m = map)
				CBIOSException.Verify(Module1.TEOS_DoSaveMap(m, &size));
			return map;
		}
	}
}
