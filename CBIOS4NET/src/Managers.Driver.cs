using System;
using System.Text;
using CbiosDriver;

namespace CBIOS4NET
{
	public abstract partial class CryptoboxManager
	{
		/// <summary>
		/// Makes the Cryptobox object for the box just opened on the context's thread: a CBU2
		/// box gets a CBU2Cryptobox. The box takes the context over.
		/// </summary>
		internal static unsafe Cryptobox CreateOpenedBoxInstance(ThreadContext tc, UInt32 Index, UInt16 wAppID)
		{
			if (tc.InvokeRequired)
				return (Cryptobox)tc.Invoke(new CreateOpenedBoxInstanceDeleg(CreateOpenedBoxInstance), new object[] { tc, Index, wAppID });
			BoxInfoRec rec;
			CBIOSException.Verify(Module1.CBIOS_GetBoxInfoAdv(&rec));
			Cryptobox box = (BoxTypeInfo)rec.BoxType == BoxTypeInfo.CBU2 ? new CBU2Cryptobox((int)Index, wAppID) : new Cryptobox((int)Index, wAppID);
			box._tc = tc;
			box.Fill(&rec);
			CriticalFinalizerHeap.Register(box);
			return box;
		}

		/// <summary>Opens the box with the given label (serial number) on the context's thread.</summary>
		private protected unsafe void OpenByLabel(ThreadContext tc, byte[] label, UInt16 wAppID, string server, ushort port)
		{
			if (label.Length > 16)
				throw new CBIOSException((uint)CBIOSErrorCode.CBIOS4NETERR_TO_LONG_LABEL);
			byte[] z = new byte[17];
			label.CopyTo(z, 0);
			CBIOSException.Verify(Module1.CBIOS_Startup());
			if (server != null)
				NetworkCBManager.ConnectCore(server, port);
			fixed (byte* p = z)
				CBIOSException.Verify(Module1.CBIOS_OpenByLabel(p, wAppID));
		}
	}

	public partial class LocalCBManager
	{
		internal override sealed void OpenByLabelCore(ThreadContext tc, byte[] label, UInt16 wAppID)
		{
			if (tc.InvokeRequired)
			{
				tc.Invoke(new __tc_OpenByLabel_label_wAppID_deleg(this.OpenByLabelCore), new object[] { tc, label, wAppID });
				return;
			}
			OpenByLabel(tc, label, wAppID, null, 0);
		}
	}

	public partial class NetworkCBManager
	{
		internal override sealed void OpenByLabelCore(ThreadContext tc, byte[] label, UInt16 wAppID)
		{
			if (tc.InvokeRequired)
			{
				tc.Invoke(new __tc_OpenByLabel_label_wAppID_deleg(this.OpenByLabelCore), new object[] { tc, label, wAppID });
				return;
			}
			OpenByLabel(tc, label, wAppID, _server, _port);
		}

		/// <summary>Connects the calling thread's driver session to a box server.</summary>
		internal static unsafe void ConnectCore(string server, ushort port)
		{
			fixed (byte* p = Encoding.ASCII.GetBytes((server ?? "") + "\0"))
				CBIOSException.Verify(Module1.CBIOS_Connect((sbyte*)p, port));
		}

		/// <summary>While connected, the CBIOS notifications reach this manager's CryptoboxEvent.</summary>
		private void RegisterNotifications() => LocalCBManager.CBIOSNotify += OnNotify;
		private void UnregisterNotifications() => LocalCBManager.CBIOSNotify -= OnNotify;
	}

	partial class StartupNotifyHandler
	{
		/// <summary>
		/// Notification support of the driver: on while this object lives. The driver raises a
		/// notification when a box is attached or removed.
		/// </summary>
		internal bool Started { get; private set; } = true;

		private void CleanUp() => Started = false;
	}

	public partial class ServerInfo
	{
		/// <summary>Reads server number <paramref name="index"/> (1-based) of the last network scan.</summary>
		internal unsafe ServerInfo(int index)
		{
			ServerInfoRec rec;
			CBIOSException.Verify(Module1.CBIOS_GetServerInfo(index, &rec));
			_name = new string(rec.Name);
			_ScanPort = rec.ScanPort;
			_boxCount = rec.BoxCount;
		}
	}
}
