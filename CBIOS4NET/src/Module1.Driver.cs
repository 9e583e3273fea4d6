using System;
using System.Runtime.InteropServices;

/// <summary>
/// The SDK's native imports. The dongle driver's exports (cbios.dll, SmarxRPrivateLibC.dll,
/// SmarxDataProtectionClient.dll) come from the driver stand-in, CbiosDriver.Driver; the few
/// C runtime calls are served by the framework.
/// </summary>
internal partial class Module1 : CbiosDriver.Driver
{
	/// <summary>C runtime operator new / sized delete for native buffers.</summary>
	internal static unsafe void* @new(ulong size) => (void*)Marshal.AllocHGlobal((IntPtr)(long)size);
	internal static unsafe void delete(void* p, ulong size) => Marshal.FreeHGlobal((IntPtr)p);

	// The data-protection client exports under the names the SDK calls them by.
	internal static uint IXBELIA_DP_SuspendAllFilters(uint processId) => SMRX_DP_SuspendAllFilters(processId);
	internal static uint IXBELIA_DP_ResumeAllFilters(uint processId) => SMRX_DP_ResumeAllFilters(processId);
	internal static uint IXBELIA_DP_StopAllFilters(uint processId) => SMRX_DP_StopAllFilters(processId);
	internal static uint IXBELIA_DP_SuspendFiltering(uint filter, uint timeout) => SMRX_DP_SuspendFiltering(filter, timeout);
	internal static uint IXBELIA_DP_ResumeFiltering(uint filter) => SMRX_DP_ResumeFiltering(filter);
	internal static uint IXBELIA_DP_StopFiltering(uint filter, uint timeout) => SMRX_DP_StopFiltering(filter, timeout);
}
