/*
 * Declares the module's native entry points and the managed helpers that sit around them. Most of
 * the code is P/Invoke declarations into the Windows kernel, the C and C++ runtimes, cbios.dll,
 * SmarxRPrivateLibC.dll and SmarxDataProtectionClient.dll, and most of these return a uint status
 * unchanged. The small helpers copy C++ standard-library behaviour onto raw pointers. Holders keep
 * an owned pointer in their first 8 bytes and hand it on by copying it and then zeroing the
 * source, allocators hold no state and compare equal, and iterators are a single pointer. Module
 * startup and shutdown work through a shared count in aih and a failure message kept in a
 * GCHandle, and onProcessUnload uses an interlocked flag so the exit work runs at most once. The
 * lock helpers track a nesting depth in lockDepth, and the two atexit initializers each allocate a
 * 256-byte list whose start is stored encoded.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;
using b;
using CBIOS4NET.Protection.Checks.Internal;
using CBIOS4NET.Protection.d.__l2;

internal partial class Module1
{
	/// <summary>
	/// These module fields use FixedAddressValueType so each has one fixed address that native code
	/// can share.
	/// </summary>
	[FixedAddressValueType]
	internal static int unloadInProgress;

	/// <summary>
	/// Progress of main initialization. resetMainInitProgress sets it back to NotStarted.
	/// </summary>
	[FixedAddressValueType]
	internal static Progress mainInitProgress;

	/// <summary>
	/// Progress of appdomain initialization. resetAppDomainInitProgress sets it back to NotStarted.
	/// </summary>
	[FixedAddressValueType]
	internal static Progress appDomainInitProgress;

	/// <summary>
	/// onProcessUnload does nothing while this is zero, so unload work only happens after something
	/// has raised it. resetUnloadRegistrationCount puts it back to zero.
	/// </summary>
	[FixedAddressValueType]
	internal static int unloadRegistrationCount;

	/// <summary>
	/// Cleared by resetPendingExit. No method in this file sets it to true.
	/// </summary>
	[FixedAddressValueType]
	internal static bool hasPendingExit;

	/// <summary>
	/// Progress of unload handling. resetUnloadProgress sets it back to NotStarted.
	/// </summary>
	[FixedAddressValueType]
	internal static Progress unloadProgress;

	/// <summary>
	/// Progress of exit handling. resetExitProgress sets it back to NotStarted.
	/// </summary>
	[FixedAddressValueType]
	internal static Progress exitProgress;

	/// <summary>
	/// The end pointer is kept without encoding; the begin pointer is stored encoded.
	/// </summary>
	[FixedAddressValueType]
	internal static unsafe delegate*<void>* __onexitend_app_domain;

	/// <summary>
	/// Holds the raw pointer form of a GCHandle, or null when nothing is stored.
	/// getThreadManagedValue rebuilds the handle from a non-null value, and setThreadManagedValue
	/// clears the field before storing a new value.
	/// </summary>
	[FixedAddressValueType]
	internal static unsafe void* managedThreadValueSlot;

	/// <summary>
	/// Nesting count used by incrementLockDepth and decrementLockDepth. It is reset to 0 only on
	/// the first entry, when no per-thread value exists yet, and bcy runs each time the count falls
	/// back to 0.
	/// </summary>
	[FixedAddressValueType]
	internal static int lockDepth;

	/// <summary>
	/// Capacity in entries. It is set to 32, which matches the 256-byte list.
	/// </summary>
	[FixedAddressValueType]
	internal static ulong __exit_list_size_app_domain;

	/// <summary>
	/// Encoded start of the appdomain exit list, set by _initatexit_app_domain. Decode it with
	/// DecodePointer before reading any slot, because the encoded value is not a usable address.
	/// </summary>
	[FixedAddressValueType]
	internal static unsafe delegate*<void>* __onexitbegin_app_domain;

	/// <summary>
	/// Used to encode and decode the exit-list start pointer. A pointer is only valid after
	/// decoding with the matching call.
	/// </summary>
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall)]
	[SecurityCritical]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void* DecodePointer(void* _Ptr);

	/// <summary>
	/// Pairs with DecodePointer. Only the value returned here, passed back through DecodePointer in
	/// the same process, gives the original pointer again.
	/// </summary>
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall)]
	[SuppressUnmanagedCodeSecurity]
	[SecurityCritical]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	public static extern unsafe void* EncodePointer(void* _Ptr);

	/// <summary>
	/// Call it once for each EnterCriticalSection, from the thread that entered, on the same
	/// structure. On 64-bit Windows the Cdecl setting has no effect, because that platform has a
	/// single calling convention.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void LeaveCriticalSection(_RTL_CRITICAL_SECTION* p0);

	/// <summary>
	/// Blocks until the calling thread owns the section. A thread that already owns it may enter
	/// again, and each entry needs its own LeaveCriticalSection.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void EnterCriticalSection(_RTL_CRITICAL_SECTION* p0);

	/// <summary>
	/// Returns a pseudo-handle that always means the calling thread. It needs no CloseHandle, and
	/// it means a different thread if it is passed to another thread.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* GetCurrentThread();

	/// <summary>
	/// The id identifies the thread only while it runs. Windows may reuse the number after the
	/// thread ends.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint GetCurrentThreadId();

	/// <summary>
	/// The second argument is a size, passed on to the sized delete; the holders here pass 1.
	/// </summary>
	[DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void delete(void* p0, ulong p1);

	/// <summary>
	/// Returns nonzero on success. Because SetLastError is set, Marshal.GetLastWin32Error gives the
	/// reason after a zero result.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int SetEvent(void* p0);

	/// <summary>
	/// Every handle from CreateEventW needs exactly one CloseHandle. A closed handle must not be
	/// passed to SetEvent or WaitForSingleObject afterwards.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int CloseHandle(void* p0);

	/// <summary>
	/// p1 is a timeout in milliseconds, and 0 tests the state without waiting. The result is a wait
	/// status code, not a boolean, so compare it with specific codes instead of testing for
	/// nonzero.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint WaitForSingleObject(void* p0, uint p1);

	/// <summary>
	/// p1 nonzero makes a manual-reset event, p2 nonzero makes it start signaled, p3 is an optional
	/// UTF-16 name, and a null p0 gives default security. A null result means failure, and
	/// GetLastWin32Error gives the reason.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* CreateEventW(_SECURITY_ATTRIBUTES* p0, int p1, int p2, char* p3);

	/// <summary>
	/// Must run once on a structure before EnterCriticalSection or LeaveCriticalSection uses it.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* p0);

	/// <summary>
	/// Allocates raw bytes; the result is freed through a matching delete.
	/// </summary>
	[DllImport("msvcrt.dll", EntryPoint = "new", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* allocateMemory(ulong p0);

	/// <summary>
	/// The SmarxRPrivateLibC.dll imports use Cdecl and PreserveSig, so each uint status comes back
	/// as it is and is not turned into an exception. They do not request SetLastError, so
	/// GetLastWin32Error carries nothing from them.
	/// </summary>
	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ActSeqFree(void* p0);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_Free(byte* p0);

	/// <summary>
	/// p0 is a pointer to a byte pointer, which lets the native side write a buffer address into a
	/// variable the caller owns. p1 likewise points at a uint the caller supplies.
	/// </summary>
	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_GenerateActCode(byte** p0, uint* p1, void* p2, byte* p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ActSeqRecFree(void* p0);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ActSeqAddRec(void* p0, void* p1);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ActSeqAddStep(void* p0, uint p1, uint p2, byte* p3, uint p4, uint p5);

	/// <summary>
	/// p0 is a void**, so the caller passes the address of its own pointer variable for the native
	/// side to fill. Passing a pointer value instead of its address would make the native side
	/// write through the wrong location.
	/// </summary>
	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ActSeqRecCreate(void** p0, void* p1, ushort p2);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ActSeqRecCreateEx(void** p0, void* p1, ushort p2, uint p3, uint p4, uint p5, uint p6, uint p7, uint p8, uint p9);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ActSeqUpdateKeyPrivate(void* p0, byte* p1, byte* p2);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ActSeqUpdateKeySession(void* p0, byte* p1, byte* p2);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ActSeqCreate(void** p0, uint p1, byte* p2, uint p3);

	/// <summary>
	/// The @ prefix lets the C# keyword new serve as a method name. This one-argument form calls
	/// into msvcrt.dll, while the managed two-argument form further down only returns the address
	/// it is given.
	/// </summary>
	[DllImport("msvcrt.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* @new(ulong p0);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ProceedActCode(uint p0, byte* p1, uint p2, byte* p3, byte* p4);

	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bdm(sbyte* p0);

	/// <summary>
	/// memmove returns its destination argument, p0. copyMemoryBlock uses that return value as its
	/// own result.
	/// </summary>
	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* memmove(void* p0, void* p1, ulong p2);

	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bdn(sbyte* p0);

	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void bdo();

	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void _CxxThrowException(void* p0, _s__ThrowInfo* p1);

	/// <summary>
	/// This runtime routine does not return to its caller.
	/// </summary>
	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void _invalid_parameter_noinfo_noreturn();

	/// <summary>
	/// This one-argument delete and the sized two-argument delete declared earlier are told apart
	/// by their parameter lists. freePointerValue and freeSbytePointerValue pass the literal 1uL,
	/// which selects the sized form and not the managed delete(void*, void*).
	/// </summary>
	[DllImport("msvcrt.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void delete(void* p0);

	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void __CxxUnregisterExceptionObject(void* p0, int p1);

	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern int __CxxQueryExceptionSize();

	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int __CxxDetectRethrow(void* p0);

	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int __CxxRegisterExceptionObject(void* p0, void* p1);

	[DllImport("msvcrt.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int __CxxExceptionFilter(void* p0, void* p1, int p2, void* p3);

	/// <summary>
	/// Raw byte* arguments are passed without marshaling. A managed array must stay pinned, for
	/// example with fixed, for the whole call, or the GC could move it while native code reads or
	/// writes it.
	/// </summary>
	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoOperation(uint p0, uint p1, byte* p2, uint p3, uint p4, byte* p5);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoGet(uint p0, byte* p1, uint* p2, uint p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bdp(void* p0);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoVerify(uint p0, byte* p1, uint p2, uint p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoDec(uint p0, byte* p1, uint p2, uint p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoClear(uint p0, byte* p1);

	/// <summary>
	/// DO_KEY_REF is passed as a raw struct pointer, so its managed layout must match the native
	/// definition field for field, or the native side reads the wrong bytes.
	/// </summary>
	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_CalculateDigitalSignature(DO_KEY_REF* p0, DO_KEY_REF* p1, uint p2, uint p3, byte* p4, uint p5, byte* p6, uint* p7, byte* p8);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoSet(uint p0, byte* p1, uint p2, uint p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoValidateDigitalSignatureF(uint p0, sbyte* p1, sbyte* p2, uint* p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoCalculateDigitalSignatureF(uint p0, sbyte* p1, sbyte* p2, byte* p3);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoValidateDigitalSignature(uint p0, byte* p1, uint p2, byte* p3, uint p4, uint* p5, byte* p6);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoCalculateDigitalSignature(uint p0, byte* p1, uint p2, byte* p3, uint* p4, byte* p5);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoGenerateB(uint p0, uint p1, void* p2, void* p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoGenerateA(uint p0, uint p1, void* p2, void* p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoSetKeys(uint p0, void* p1, void* p2, void* p3, void* p4, byte* p5);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoCryptAESEx(uint p0, byte* p1, byte* p2, byte* p3, uint p4, byte* p5);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoDecryptRSAEx(uint p0, byte* p1, uint p2, byte* p3, uint* p4, byte* p5);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoEncryptRSAEx(uint p0, byte* p1, uint p2, byte* p3, uint* p4, byte* p5);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoGenerateEx(uint p0, uint p1, void* p2, void* p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoClearKey(uint p0, void* p1, byte* p2);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoSetKey(uint p0, void* p1, void* p2, byte* p3);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoCryptAES(uint p0, uint p1, byte* p2, byte* p3, byte* p4, uint p5, byte* p6);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoValidateFileSignature(uint p0, uint p1, sbyte* p2, sbyte* p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoCalculateFileSignature(uint p0, uint p1, void* p2, sbyte* p3, sbyte* p4, byte* p5);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoGenerate(uint p0, void* p1, void* p2, byte* p3);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoDecryptRSA(uint p0, uint p1, byte* p2, uint p3, byte* p4, uint* p5, byte* p6);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoEncryptRSA(uint p0, uint p1, byte* p2, uint p3, byte* p4, uint* p5, byte* p6);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoInc(uint p0, byte* p1, uint p2, uint p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoUnlimited(uint p0, byte* p1);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_GetRequestParam(void* p0, _GUID* p1, byte** p2, uint* p3);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_TranslateRequestFromHandle(_RFP_Request* p0, void* p1, byte* p2, byte* p3);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_LoadRequest(void** p0, byte* p1, uint p2);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_RequestFree(void* p0);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_GetVersion(uint* p0, uint* p1);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_MakeRequest(uint p0, void* p1, byte** p2, uint* p3, byte* p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_ClearRequest(uint p0, byte* p1);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_AddRequestParam(void* p0, _GUID* p1, byte* p2, uint p3, int p4);

	[DllImport("SmarxRPrivateLibC.dll", CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint RFP_PrepareRequest(void** p0, _RFP_Request* p1, uint p2);

	/// <summary>
	/// The index form takes a box index; the form without it works on the box that is currently
	/// open.
	/// </summary>
	[DllImport("cbios.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern int CBIOS_IsBoxLockedByOthersI(int p0);

	/// <summary>
	/// The second argument is a 16-bit value, also passed to OpenByLabel, OpenByApp and OpenByName.
	/// </summary>
	[DllImport("cbios.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_OpenByIndex(int p0, ushort p1);

	/// <summary>
	/// cbios.dll imports that set no calling convention use the DllImport default, Winapi, which is
	/// StdCall on Windows, like the imports that name StdCall explicitly.
	/// </summary>
	[DllImport("cbios.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_Startup();

	[DllImport("cbios.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBM_GetVolumePathI(int p0, sbyte* p1);

	[DllImport("cbios.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetSerialNumI(int p0, byte* p1);

	/// <summary>
	/// CBIOS_APP_INFO is filled through a raw pointer, so the struct's size and layout must match
	/// what cbios.dll expects, or the call writes past it or leaves fields wrong.
	/// </summary>
	[DllImport("cbios.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetAppInfoI(int p0, int p1, CBIOS_APP_INFO* p2);

	[DllImport("cbios.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetBoxInfoAdvI(int p0, CBIOS_BOX_INFO_ADV* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern int CBIOS_IsBoxLockedByOthers();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBM_GetVolumePath(sbyte* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetSerialNum(byte* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetBoxInfoAdv(CBIOS_BOX_INFO_ADV* p0);

	/// <summary>
	/// The void* buffers cross without marshaling or copying, so managed data must be pinned for
	/// the whole call, and the buffers must be large enough for what the native side writes.
	/// </summary>
	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBU2_CryptAES(uint p0, uint p1, void* p2, void* p3, void* p4, uint p5);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBU2_SetKeyAES(uint p0, CBIOS_AES_KEY* p1, CBIOS_AES_KEY_INFO* p2);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBU2_GetKeyInfoAES(uint p0, CBIOS_AES_KEY_INFO* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBU2_SetKeyInfoAES(uint p0, CBIOS_AES_KEY_INFO* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_CBU2_LockKeyAES(uint p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBU2_SetKeyRSA(uint p0, CBIOS_RSA_KEY* p1, CBIOS_RSA_KEY_INFO* p2);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBU2_DecryptRSA(uint p0, uint p1, void* p2, uint p3, void* p4, uint* p5);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBU2_EncryptRSA(uint p0, uint p1, void* p2, uint p3, void* p4, uint* p5);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBU2_GetKeyInfoRSA(uint p0, CBIOS_RSA_KEY_INFO* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CBU2_SetKeyInfoRSA(uint p0, CBIOS_RSA_KEY_INFO* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_CBU2_LockKeyRSA(uint p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_DecryptRSAEx(CBIOS_RSA_KEY* p0, uint p1, void* p2, uint p3, void* p4, uint* p5);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_EncryptRSAEx(CBIOS_RSA_KEY* p0, uint p1, void* p2, uint p3, void* p4, uint* p5);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GenerateKeyPairRSAEx(CBIOS_RSA_KEY* p0, CBIOS_RSA_KEY* p1, ushort p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetKeyPrivateRSA(uint p0, uint p1, CBIOS_RSA_PRIVATE_KEY* p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetKeyPrivateRSA(uint p0, uint p1, CBIOS_RSA_PRIVATE_KEY* p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetKeyPublicRSA(uint p0, uint p1, CBIOS_RSA_PUBLIC_KEY* p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetKeyPublicRSA(uint p0, uint p1, CBIOS_RSA_PUBLIC_KEY* p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_DecryptInternalRSA(uint p0, void* p1, uint p2, void* p3, uint* p4, byte* p5);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_EncryptInternalRSA(uint p0, void* p1, uint p2, void* p3, uint* p4, byte* p5);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_DecryptRSA(uint p0, uint p1, void* p2, uint p3, void* p4, uint* p5, byte* p6);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_EncryptRSA(uint p0, uint p1, void* p2, uint p3, void* p4, uint* p5, byte* p6);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GenerateKeyPairRSA(uint p0, uint p1, uint p2, uint p3, ushort p4, byte* p5, byte* p6);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CryptFixed(uint p0, void* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CryptPrivate(uint p0, void* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CryptSession(uint p0, void* p1);

	/// <summary>
	/// Key and IV material crosses as raw byte pointers with no length argument, so each buffer
	/// must hold at least as many bytes as the native side reads.
	/// </summary>
	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetIVPrivate(byte* p0, byte* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetKeyPrivate(byte* p0, byte* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetIVSession(byte* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetKeySession(byte* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetHWRand(uint p0, void* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_ReadRAM3(uint p0, uint p1, void* p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_ReadRAM2(uint p0, uint p1, void* p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_ReadRAM1(uint p0, uint p1, void* p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_WriteRAM3(uint p0, uint p1, void* p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_WriteRAM2(uint p0, uint p1, void* p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_WriteRAM1(uint p0, uint p1, void* p2, byte* p3);

	/// <summary>
	/// The two byte pointers carry password data, and no length is passed with them. Their expected
	/// size is therefore fixed by the native side and is not checked here.
	/// </summary>
	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetAPW(byte* p0, byte* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetUPW(byte* p0, byte* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_APWLogin(byte* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_UPWLogin(byte* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_ReleaseLicence();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_LockLicence();

	/// <summary>
	/// Most CBIOS calls return a uint status code. The byte pointers at the end take input data
	/// such as passwords or keys.
	/// </summary>
	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetRuleAppLicences(ushort p0, byte p1, byte p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CheckAppLicence(ushort p0, uint* p1, uint* p2);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetAppLicences(ushort p0, uint p1, uint p2, byte* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetAppLicences(ushort p0, uint* p1, uint* p2);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_LockBox();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_UnlockBox();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_CheckBox();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetLabel(byte* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_Finish();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_Disconnect();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_Close();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_Logout();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_CheckServerPasswd(byte* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetServerPasswd(byte* p0, byte* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetKeepAliveParams(uint* p0, int* p1, byte* p2);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetKeepAliveParams(uint p0, int p1, byte* p2);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetConnTimeout(int* p0, byte* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetConnTimeout(int p0, byte* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_StopServer(byte* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_SetPort(ushort p0, byte* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_RestartServer(byte* p0);

	/// <summary>
	/// p1 is passed by pointer and is read and written by the native side; its meaning is not shown
	/// here.
	/// </summary>
	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetSessionList(NETCBIOS_CONNECTION_REC* p0, uint* p1);

	/// <summary>
	/// Returns an int, unlike most CBIOS calls, which return a uint status. CBIOS_ScanBoxes also
	/// returns an int.
	/// </summary>
	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern int CBIOS_ScanNetwork(uint p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_Connect(sbyte* p0, ushort p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_SetScanPort(ushort p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetScanPort(ushort* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_OpenByLabel(byte* p0, ushort p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_OpenByApp(ushort p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_OpenByName(uint p0, ushort p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern int CBIOS_ScanBoxes();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoRefGetParameter(uint p0, uint p1, byte* p2, uint* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoRefSetParameter(uint p0, uint p1, byte* p2, uint p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_MD5Hash(void* p0, uint p1, void* p2, uint* p3);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint TEOS_DoCreateReference(uint p0, uint p1, uint p2, uint p3, uint p4);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint TEOS_DoDeleteReference(uint p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoSaveMap(byte* p0, uint* p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoRefGetBaseParameters(uint p0, uint* p1, uint* p2, uint* p3, uint* p4);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoRefFindByIndex(int p0, uint* p1);

	/// <summary>
	/// Returns a plain int. TEOS_DoRefFindByIndex also takes an int index, which suggests the two
	/// are meant to be used together to walk the references.
	/// </summary>
	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern int TEOS_DoRefCount();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint TEOS_DoLoadMap(byte* p0, uint p1);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint CBIOS_SetTransactionMark(uint p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetTransactionMark(uint* p0);

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint TEOS_DoClearReferences();

	[DllImport("cbios.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint CBIOS_GetServerInfo(int p0, CBIOS_SERVER_INFO* p1);

	[DllImport("MSVCP140.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe std.bt* bdq(std.bt* p0);

	/// <summary>
	/// Two overloads share the name bdr, one taking int* and one taking long*. C# picks between
	/// them by the pointer type of the second argument.
	/// </summary>
	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe std.du* bdr(std.du* p0, int* p1);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe std.dx* bds(std.dx* p0, std.dy* p1, int p2);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe std.dz* bdt(std.dz* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe std.dy* bdu(std.dy* p0);

	/// <summary>
	/// The bool return is marshaled as one byte to match a native bool.
	/// </summary>
	[DllImport("MSVCP140.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static extern unsafe bool bdv(SmarxRuntime.PrioritySmarxExceptionCompare* p0, std.db* p1, std.db* p2);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe std.du* bdr(std.du* p0, long* p1);

	/// <summary>
	/// __std_exception_copy and __std_exception_destroy work as a pair. Each copy made into p1 must
	/// later be released through __std_exception_destroy.
	/// </summary>
	[DllImport("VCRUNTIME140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void __std_exception_copy(__std_exception_data* p0, __std_exception_data* p1);

	[DllImport("VCRUNTIME140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void __std_exception_destroy(__std_exception_data* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static extern unsafe bool bdw(std.ios_base* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bdx(std.dx* p0);

	[DllImport("MSVCP140.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bdp(void* p0, ulong p1);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe sbyte* bdy(std.dy* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bdz(std.dy* p0, int p1);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bea(std.dy* p0, sbyte* p1, sbyte* p2, sbyte* p3);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe sbyte* beb(std.dy* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe sbyte* bec(std.dy* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bed(std.dy* p0, int p1);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bee(std.dy* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe sbyte* bef(std.dy* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe sbyte* beg(std.dy* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe sbyte* beh(std.dy* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe sbyte* bei(std.dy* p0);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bej(std.dy* p0, sbyte* p1, sbyte* p2, sbyte* p3);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bea(std.dy* p0, sbyte* p1, sbyte* p2);

	[DllImport("MSVCP140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void bek(std.dz* p0);

	/// <summary>
	/// Returns an int, not a bool, so a caller has to compare it with zero itself.
	/// </summary>
	[DllImport("VCRUNTIME140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int __std_type_info_compare(__std_type_info_data* p0, __std_type_info_data* p1);

	[DllImport("MSVCP140.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe std.cz* bel(std.cz* p0);

	/// <summary>
	/// destroyExceptionPtr calls this. After it runs, the exception_ptr storage must not be read
	/// again.
	/// </summary>
	[DllImport("VCRUNTIME140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void __ExceptionPtrDestroy(void* p0);

	/// <summary>
	/// copyExceptionPtr calls this with the destination first and the source second, which is the
	/// reverse of the usual source, destination order.
	/// </summary>
	[DllImport("VCRUNTIME140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void __ExceptionPtrCopy(void* p0, void* p1);

	/// <summary>
	/// SMRX_DP_ENCR_KEY_INFO is passed as a raw pointer, so its layout must match the native
	/// definition.
	/// </summary>
	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint SMRX_DP_GetSignature(SMRX_DP_ENCR_KEY_INFO* p0, byte* p1);

	/// <summary>
	/// Paths are passed as UTF-16 char pointers, as the W suffix shows.
	/// </summary>
	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint SMRX_DP_EncryptFileW(char* p0, char* p1, int p2, char* p3, SMRX_DP_ENCR_KEY_INFO* p4);

	/// <summary>
	/// Converts a status code to text in the given sbyte buffer; the buffer must be large enough
	/// for the text.
	/// </summary>
	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint SMRX_DP_ErrorToText(uint p0, sbyte* p1);

	/// <summary>
	/// The SmarxDataProtectionClient.dll imports use StdCall and PreserveSig, so each uint status
	/// comes back as it is.
	/// </summary>
	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint SMRX_DP_StopFiltering(uint p0, uint p1);

	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint SMRX_DP_ResumeFiltering(uint p0);

	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint SMRX_DP_SuspendFiltering(uint p0, uint p1);

	/// <summary>
	/// The char* arguments marshal as UTF-16 pointers because C# char is two bytes. Each string
	/// must be null-terminated and pinned for the call.
	/// </summary>
	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint SMRX_DP_StartFilteringW(char* p0, uint p1, int p2, char* p3, SMRX_DP_ENCR_KEY_INFO* p4, uint* p5, uint p6);

	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint SMRX_DP_StopAllFilters(uint p0);

	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint SMRX_DP_ResumeAllFilters(uint p0);

	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint SMRX_DP_SuspendAllFilters(uint p0);

	[DllImport("SmarxDataProtectionClient.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe uint SMRX_DP_AutoEncryptAllNewFiles(uint p0, SMRX_DP_ENCR_KEY_INFO* p1);

	[DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* _getFiberPtrId();

	/// <summary>
	/// onCrtShutdown calls this only while aij is set, and clears aij afterwards so a second
	/// shutdown skips it.
	/// </summary>
	[DllImport("VCRUNTIME140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void _cexit();

	/// <summary>
	/// p0 is a time in milliseconds. exitApplicationOnError uses Thread.Sleep, not this import.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void Sleep(uint p0);

	/// <summary>
	/// Ends the process at once, without running managed finally blocks.
	/// </summary>
	[DllImport("KERNEL32.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void abort();

	[DllImport("VCRUNTIME140.dll", CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void __security_init_cookie();

	[DllImport("VCRUNTIME140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

	[DllImport("VCRUNTIME140.dll", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void terminate();

	internal static unsafe byte* getPointerValue(std.ap* self)
	{
		// Reads the owned pointer without changing the holder, so the holder still owns and frees
		// it.
		return *(byte**)self;
	}

	/// <summary>
	/// Frees whatever value the holder keeps. After releasePointerValue or a move, that value is 0,
	/// so delete receives a null pointer.
	/// </summary>
	internal static unsafe void freePointerValue(std.ap* self)
	{
		// Frees through the sized operator delete with size 1. It does not clear the slot, so the
		// holder must not be freed twice.
		delete(*(void**)self, 1uL);
	}

	/// <summary>
	/// Overwrites the slot without freeing the old pointer. The previous owner must already have
	/// been freed or released, or that memory has no holder left.
	/// </summary>
	internal static unsafe std.ap* setPointerValue(std.ap* self, byte* _Ptr)
	{
		*(byte**)self = _Ptr;
		// Returns self so that construction and assignment calls can be chained, as the C++ forms
		// allow.
		return self;
	}

	/// <summary>
	/// Moves ownership: the target takes the 8-byte pointer and the source is zeroed, so only one
	/// holder will free it.
	/// </summary>
	internal static unsafe std.ao* movePointerInto(std.ap* self, std.ao* target)
	{
		*(long*)target = *(long*)self;
		*(long*)self = 0L;
		// target now holds the pointer and self holds 0. Example: self holds P and target holds Q,
		// which gives target P and self 0. Q is dropped without being freed.
		return target;
	}

	/// <summary>
	/// Same as setPointerValue, but for the std.ao holder type. The old pointer is overwritten
	/// without being freed.
	/// </summary>
	internal static unsafe std.ao* setHolderPointer(std.ao* self, byte* _Right)
	{
		*(byte**)self = _Right;
		return self;
	}

	/// <summary>
	/// Reads the sbyte pointer without giving up ownership.
	/// </summary>
	internal static unsafe sbyte* getSbytePointerValue(std.aq* self)
	{
		return *(sbyte**)self;
	}

	/// <summary>
	/// The sbyte counterpart of freePointerValue. The slot keeps its old value after the free, so
	/// the holder must not be freed again.
	/// </summary>
	internal static unsafe void freeSbytePointerValue(std.aq* self)
	{
		delete(*(void**)self, 1uL);
	}

	/// <summary>
	/// The pointer self held before is overwritten without being freed. Example: self holds A and
	/// _Right holds B, which gives self B and _Right 0, and A is left without a holder.
	/// </summary>
	[SpecialName]
	internal static unsafe std.aq* moveAssignSbytePointer(std.aq* self, std.aq* _Right)
	{
		// The value is read before the source is zeroed. This keeps self-assignment working: when
		// self and _Right are the same slot, the pointer is written back after zeroing.
		sbyte* value = *(sbyte**)_Right;
		*(long*)_Right = 0L;
		*(sbyte**)self = value;
		return self;
	}

	/// <summary>
	/// Stores _Ptr without freeing the previous pointer.
	/// </summary>
	internal static unsafe std.aq* setSbytePointerValue(std.aq* self, sbyte* _Ptr)
	{
		*(sbyte**)self = _Ptr;
		return self;
	}

	/// <summary>
	/// Trace: with self and _Right equal and holding P, value is P, the slot is zeroed, and then P
	/// is written back, so the slot ends holding P.
	/// </summary>
	[SpecialName]
	internal static unsafe std.ap* moveAssignPointer(std.ap* self, std.ap* _Right)
	{
		// Same order as moveAssignSbytePointer: read, zero the source, then write, so
		// self-assignment keeps the pointer.
		byte* value = *(byte**)_Right;
		*(long*)_Right = 0L;
		*(byte**)self = value;
		return self;
	}

	internal static unsafe sbyte* releaseSbytePointerValue(std.aq* self)
	{
		// Gives the pointer to the caller and leaves the holder at 0, so the holder no longer
		// frees it.
		long value = *(long*)self;
		*(long*)self = 0L;
		// The 8-byte value is turned back into a pointer. This relies on pointers being 8 bytes,
		// which the long reads throughout this file assume.
		return (sbyte*)value;
	}

	internal static unsafe byte* releasePointerValue(std.ap* self)
	{
		// Gives the pointer to the caller and empties the holder; the caller now owns the memory.
		long value = *(long*)self;
		*(long*)self = 0L;
		// Returns the pointer the holder had. It is null if the holder was already empty.
		return (byte*)value;
	}

	/// <summary>
	/// Moves the pointer from the std.aq holder into the std.at holder and zeroes the source. Any
	/// pointer target held before is overwritten without being freed.
	/// </summary>
	internal static unsafe std.at* moveSbytePointerInto(std.aq* self, std.at* target)
	{
		*(long*)target = *(long*)self;
		*(long*)self = 0L;
		return target;
	}

	/// <summary>
	/// Stores the pointer in an std.at holder. The old value is not freed.
	/// </summary>
	internal static unsafe std.at* setSbyteHolderPointer(std.at* self, sbyte* _Right)
	{
		*(sbyte**)self = _Right;
		return self;
	}

	/// <summary>
	/// The allocator keeps no state, so construction does nothing and returns the same address.
	/// </summary>
	internal static unsafe std.au* initAllocator(std.au* self)
	{
		return self;
	}

	/// <summary>
	/// Same as initAllocator, for the string allocator type.
	/// </summary>
	internal static unsafe std.av* initStringAllocator(std.av* self)
	{
		return self;
	}

	/// <summary>
	/// Nothing to set up. The caller fills the buffer's bytes afterwards.
	/// </summary>
	internal static unsafe std.ax._Bxty* initStringBuffer(std.ax._Bxty* self)
	{
		return self;
	}

	/// <summary>
	/// The buffer holds no resource of its own, so destroying it does nothing. Heap memory goes
	/// back through deallocateChars.
	/// </summary>
	internal static unsafe void destroyStringBuffer(std.ax._Bxty* self)
	{
	}

	/// <summary>
	/// Nothing is freed here. A string that owns heap storage must release it some other way, for
	/// example through aog as assignString does.
	/// </summary>
	internal static unsafe void destroyString(std.ax* self)
	{
	}

	/// <summary>
	/// Does nothing, like destroyString.
	/// </summary>
	internal static unsafe void destroyStringPair(std.ay* self)
	{
	}

	/// <summary>
	/// Does nothing. The compressed pair keeps no resource that needs releasing here.
	/// </summary>
	internal static unsafe void destroyCompressedPair(std.az* self)
	{
	}

	/// <summary>
	/// _First1 is the destination and _First2 the source, and _Count is in bytes because the
	/// element is sbyte. Example: count 5 moves 5 bytes and returns _First1.
	/// </summary>
	internal static unsafe sbyte* copyMemoryBlock(sbyte* _First1, sbyte* _First2, ulong _Count)
	{
		sbyte* result;
		// A zero count never calls memmove, so either pointer may be null or invalid in that case.
		// The result is still _First1.
		if (_Count == 0L)
		{
			result = _First1;
		}
		else
		{
			// memmove is used because the ranges may overlap.
			result = (sbyte*)memmove(_First1, _First2, _Count);
		}
		return result;
	}

	/// <summary>
	/// The string value sits at offset 0 of the pair, so the pair's own address is the value's
	/// address.
	/// </summary>
	internal static unsafe std.ax* getStringValue(std.ay* self)
	{
		return (std.ax*)self;
	}

	/// <summary>
	/// Same as the std.ay overload. For std.az, too, the value is at offset 0.
	/// </summary>
	internal static unsafe std.ax* getStringValue(std.az* self)
	{
		return (std.ax*)self;
	}

	/// <summary>
	/// The allocator puts no limit below the full ulong range. Any real limit comes from
	/// getMaxStringSize or from the allocation itself.
	/// </summary>
	internal static unsafe ulong getMaxSize(std.au* self)
	{
		return ulong.MaxValue;
	}

	/// <summary>
	/// Same result as getMaxSize, taken through the allocator argument.
	/// </summary>
	internal static unsafe ulong getAllocatorMaxSize(std.au* _Al)
	{
		return ulong.MaxValue;
	}

	/// <summary>
	/// Returns the full ulong range. The _Nil tag only selects this overload.
	/// </summary>
	internal static unsafe ulong getStringAllocatorMaxSize(std.av* self, std._Nil nil)
	{
		return ulong.MaxValue;
	}

	/// <summary>
	/// The allocator and the string value both resolve to the start of the pair, so this cast gives
	/// the same address as getStringValue.
	/// </summary>
	internal static unsafe std.av* getStringAllocator(std.ay* self)
	{
		return (std.av*)self;
	}

	/// <summary>
	/// Same address as getStringValue for std.az. The stateless allocator takes up no bytes of its
	/// own.
	/// </summary>
	internal static unsafe std.av* getStringAllocator(std.az* self)
	{
		return (std.av*)self;
	}

	/// <summary>
	/// This is ulong.MaxValue minus 1, which leaves room for a terminator within the size range.
	/// </summary>
	internal static unsafe ulong getMaxStringSize(std.ar* self)
	{
		// Example: a string of this length plus one terminator byte adds up to exactly
		// ulong.MaxValue.
		return 18446744073709551614uL;
	}

	/// <summary>
	/// The byte count asked of anp is _Count times 1, so a request for 10 chars asks for 10 bytes.
	/// The result must go back through deallocateChars with the same count.
	/// </summary>
	internal static unsafe sbyte* allocateChars(std.au* self, ulong _Count)
	{
		// Element size 1; the final true is passed on to anp unchanged.
		return (sbyte*)anp(_Count, 1uL, true);
	}

	/// <summary>
	/// Same as the std.au overload. Free the result with the matching deallocateChars and count.
	/// </summary>
	internal static unsafe sbyte* allocateChars(std.av* self, ulong _Count)
	{
		return (sbyte*)anp(_Count, 1uL, true);
	}

	/// <summary>
	/// Placement form: no memory is allocated, and the given address is returned as the object's
	/// location.
	/// </summary>
	internal static unsafe void* @new(ulong _Size, void* _Where)
	{
		// The two-argument overload only returns _Where. It must not be confused with the
		// one-argument import, which allocates.
		return _Where;
	}

	internal static unsafe void constructPointer(std.au* self, sbyte** _Ptr, sbyte** source)
	{
		// A null destination is skipped; otherwise the 8-byte pointer is copied from source.
		if (_Ptr != null)
		{
			*(long*)_Ptr = *(long*)source;
		}
	}

	/// <summary>
	/// Behaves like constructPointer. The allocator argument is not read.
	/// </summary>
	internal static unsafe void constructPointerWithAllocator(std.au* _Al, sbyte** _Ptr, sbyte** source)
	{
		if (_Ptr != null)
		{
			*(long*)_Ptr = *(long*)source;
		}
	}

	/// <summary>
	/// Identity forwarding. It returns exactly the pointer passed in.
	/// </summary>
	internal static unsafe sbyte** forwardPointer(sbyte** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// The std.av version of constructPointer. A null _Ptr again skips the copy.
	/// </summary>
	internal static unsafe void constructPointer(std.av* self, sbyte** _Ptr, sbyte** source)
	{
		if (_Ptr != null)
		{
			*(long*)_Ptr = *(long*)source;
		}
	}

	/// <summary>
	/// Pointers have no destructor, so nothing happens. The pointed-to memory is not touched.
	/// </summary>
	internal static unsafe void destroyPointer(std.au* self, sbyte** _Ptr)
	{
	}

	/// <summary>
	/// Does nothing, as destroyPointer does.
	/// </summary>
	internal static unsafe void destroyPointerWithAllocator(std.au* _Al, sbyte** _Ptr)
	{
	}

	/// <summary>
	/// Does nothing for the string allocator either.
	/// </summary>
	internal static unsafe void destroyPointer(std.av* self, sbyte** _Ptr)
	{
	}

	/// <summary>
	/// Returns its argument. A move of a raw pointer does not clear the source here.
	/// </summary>
	internal static unsafe sbyte** movePointer(sbyte** _Val)
	{
		return _Val;
	}

	/// <summary>
	/// The inline buffer also begins at offset 0, so it shares its address with the value and the
	/// allocator.
	/// </summary>
	internal static unsafe std.ax._Bxty* getStringBuffer(std.az* self)
	{
		return (std.ax._Bxty*)self;
	}

	/// <summary>
	/// Pairs with allocateChars on std.au. Passing a different count than was allocated breaks the
	/// size that aoc is given.
	/// </summary>
	internal static unsafe void deallocateChars(std.au* self, sbyte* _Ptr, ulong _Count)
	{
		// Element size 1 byte; _Count must match the count used at allocation.
		aoc(_Ptr, _Count, 1uL);
	}

	/// <summary>
	/// Pairs with allocateChars on std.av, with 1-byte elements.
	/// </summary>
	internal static unsafe void deallocateChars(std.av* self, sbyte* _Ptr, ulong _Count)
	{
		aoc(_Ptr, _Count, 1uL);
	}

	/// <summary>
	/// Const form. Same cast and same address as getStringAllocator.
	/// </summary>
	internal static unsafe std.av* getStringAllocatorConst(std.ay* self)
	{
		return (std.av*)self;
	}

	internal static unsafe std.av* getStringAllocatorConst(std.az* self)
	{
		return (std.av*)self;
	}

	/// <summary>
	/// Const form of getStringValue. Returns the same address.
	/// </summary>
	internal static unsafe std.ax* getStringValueConst(std.ay* self)
	{
		return (std.ax*)self;
	}

	internal static unsafe std.ax* getStringValueConst(std.az* self)
	{
		return (std.ax*)self;
	}

	/// <summary>
	/// Copies one byte. Both pointers must be valid, since no null check is made.
	/// </summary>
	internal static unsafe void assignByte(sbyte* _Left, sbyte* _Right)
	{
		*_Left = *_Right;
	}

	/// <summary>
	/// Returns its argument unchanged.
	/// </summary>
	internal static unsafe sbyte* identityPointer(sbyte* _Ptr)
	{
		return _Ptr;
	}

	/// <summary>
	/// The callback goes in as a managed function pointer. disposeCriticalFinalizerHeap takes no
	/// arguments and returns nothing, and its signature must stay that way to fit
	/// delegate*&lt;void&gt;.
	/// </summary>
	internal static unsafe void registerAtExitCallback()
	{
		// disposeCriticalFinalizerHeap is queued to run at exit, which calls
		// CriticalFinalizerHeap.DisposeAll.
		_atexit_m(&disposeCriticalFinalizerHeap);
	}

	/// <summary>
	/// self is not read. Every call disposes the whole heap, whatever holder it came through.
	/// </summary>
	internal static unsafe void disposeCriticalHeapHolder(CBIOS4NET.CriticalFinalizerHeapHolder* self)
	{
		CBIOS4NET.CriticalFinalizerHeap.DisposeAll();
	}

	internal static void disposeCriticalFinalizerHeap()
	{
		// DisposeAll is static, so this call and disposeCriticalHeapHolder reach the same shared
		// heap.
		CBIOS4NET.CriticalFinalizerHeap.DisposeAll();
	}

	/// <summary>
	/// The handler argument is also not read, so every handler that reaches this method has the
	/// same effect.
	/// </summary>
	internal static unsafe void exitApplicationOnError(br* handler, SmarxRuntime.SmarxException* exception)
	{
		// Asks the Windows Forms message loop to close, then sleeps 50 ms so the exit request can
		// start before control returns. The exception argument is not read.
		System.Windows.Forms.Application.Exit();
		// Thread.Sleep blocks the calling thread for 50 ms. On the UI thread, no messages are
		// pumped during that time.
		System.Threading.Thread.Sleep(50);
	}

	/// <summary>
	/// Hands the stored interface pointer to the caller and zeroes the holder. After this, the
	/// holder no longer releases it.
	/// </summary>
	internal static unsafe SmarxRuntime.Protection.ISmarxAc* releaseAcPointer(std.bt* self)
	{
		long value = *(long*)self;
		*(long*)self = 0L;
		return (SmarxRuntime.Protection.ISmarxAc*)value;
	}

	/// <summary>
	/// std.bv is handled as std.bx at the same address, and the destruction is passed to apf.
	/// </summary>
	internal static unsafe void destroyAcHolder(std.bv* self)
	{
		apf((std.bx*)self);
	}

	/// <summary>
	/// Passes the holder straight to apf.
	/// </summary>
	internal static unsafe void destroyAcHolderBase(std.bx* self)
	{
		apf(self);
	}

	/// <summary>
	/// The slot is at offset 0, so the holder's address is the address of the ISmarxAc pointer.
	/// </summary>
	internal static unsafe SmarxRuntime.Protection.ISmarxAc** getAcSlot(std.bz* self)
	{
		return (SmarxRuntime.Protection.ISmarxAc**)self;
	}

	/// <summary>
	/// The slot pair is also at offset 0.
	/// </summary>
	internal static unsafe std.ca* getAcSlotPair(std.bz* self)
	{
		return (std.ca*)self;
	}

	/// <summary>
	/// Reads the pointer without releasing it, so the holder still owns it.
	/// </summary>
	internal static unsafe SmarxRuntime.Protection.ISmarxAc* getAcValue(std.bt* self)
	{
		return *(SmarxRuntime.Protection.ISmarxAc**)self;
	}

	/// <summary>
	/// Same offset-0 cast for the std.cb holder.
	/// </summary>
	internal static unsafe SmarxRuntime.Protection.ISmarxAc** getAcSlot(std.cb* self)
	{
		return (SmarxRuntime.Protection.ISmarxAc**)self;
	}

	internal static unsafe std.ca* getAcSlotPair(std.cb* self)
	{
		return (std.ca*)self;
	}

	/// <summary>
	/// Const form. Returns the same address as getAcSlot.
	/// </summary>
	internal static unsafe SmarxRuntime.Protection.ISmarxAc** getAcSlotConst(std.bz* self)
	{
		return (SmarxRuntime.Protection.ISmarxAc**)self;
	}

	internal static unsafe SmarxRuntime.Protection.ISmarxAc** getAcSlotConst(std.cb* self)
	{
		return (SmarxRuntime.Protection.ISmarxAc**)self;
	}

	/// <summary>
	/// Returns the holder's own address as an untyped pointer.
	/// </summary>
	internal static unsafe void* getAcHolderAddress(std.bx* self)
	{
		return self;
	}

	/// <summary>
	/// Identity forwarding of the handler pointer.
	/// </summary>
	internal static unsafe br* forwardExitHandler(br* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Stateless allocator, so there is nothing to initialize.
	/// </summary>
	internal static unsafe std.cd* initFunctionAllocator(std.cd* self)
	{
		return self;
	}

	internal static unsafe br* moveExitHandler(br* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Same effect as the other exitApplicationOnError overloads. Neither argument is read.
	/// </summary>
	internal static unsafe void exitApplicationOnError(std.ce* self, SmarxRuntime.SmarxException* exception)
	{
		System.Windows.Forms.Application.Exit();
		System.Threading.Thread.Sleep(50);
	}

	/// <summary>
	/// Example: a count of 3 gives 3 times 16, which is 48 bytes, to aoc.
	/// </summary>
	internal static unsafe void deallocateExitHandlers(std.cf* self, std.ce* _Ptr, ulong _Count)
	{
		// Element size is 16 bytes. The count must be the one used to allocate these nodes.
		aoc(_Ptr, _Count, 16uL);
	}

	/// <summary>
	/// The handler value is at offset 0 of the pair.
	/// </summary>
	internal static unsafe br* getExitHandlerValue(std.cg* self)
	{
		return (br*)self;
	}

	internal static unsafe br* getExitHandlerValueConst(std.cg* self)
	{
		return (br*)self;
	}

	/// <summary>
	/// The allocator is also at offset 0, sharing its address with the handler value.
	/// </summary>
	internal static unsafe std.cd* getExitHandlerAllocator(std.cg* self)
	{
		return (std.cd*)self;
	}

	/// <summary>
	/// Same 16-byte element size as deallocateExitHandlers. The count must match the allocation.
	/// </summary>
	internal static unsafe void deallocateExitHandlerNodes(std.ch* self, std.ce* _Ptr, ulong _Count)
	{
		aoc(_Ptr, _Count, 16uL);
	}

	/// <summary>
	/// Returns the exception pointer unchanged.
	/// </summary>
	internal static unsafe SmarxRuntime.SmarxException* forwardException(SmarxRuntime.SmarxException* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Always true. The handler is not checked, not even for null.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool isExitHandlerCallable(br* _Arg)
	{
		return true;
	}

	/// <summary>
	/// Rebinding a stateless allocator copies nothing, so self is returned as it is.
	/// </summary>
	internal static unsafe std.cf* rebindExitAllocator(std.cf* self, std.cd* _Right)
	{
		return self;
	}

	internal static unsafe std.cf* rebindExitAllocatorCopy(std.cf* self, std.cd* _Right)
	{
		return self;
	}

	/// <summary>
	/// Returns the handler pointer unchanged.
	/// </summary>
	internal static unsafe br* getExitHandler(br* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// The std.bs tag only selects this overload. The behavior is the same as the other
	/// exitApplicationOnError forms.
	/// </summary>
	internal static unsafe void exitApplicationOnError(std.bs tag, br* handler, SmarxRuntime.SmarxException* exception)
	{
		System.Windows.Forms.Application.Exit();
		System.Threading.Thread.Sleep(50);
	}

	internal static unsafe std.cd* forwardFunctionAllocator(std.cd* _Arg)
	{
		return _Arg;
	}

	internal static unsafe void* getAcHolderAddressConst(std.bx* self)
	{
		return self;
	}

	internal static unsafe std.cd* getExitHandlerAllocatorConst(std.cg* self)
	{
		return (std.cd*)self;
	}

	internal static unsafe br* passExitHandler(br* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Same shutdown request and 50 ms pause. Neither argument is read.
	/// </summary>
	internal static unsafe void exitApplicationOnError2(br* _Obj, SmarxRuntime.SmarxException* exception)
	{
		System.Windows.Forms.Application.Exit();
		System.Threading.Thread.Sleep(50);
	}

	/// <summary>
	/// Always true, whatever handler or tag is given.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool isExitHandlerCallable(br* handler, std.i tag)
	{
		return true;
	}

	internal static unsafe std.cd* passFunctionAllocator(std.cd* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Nothing is copied from other. The node allocator keeps no state.
	/// </summary>
	internal static unsafe std.ch* rebindExitNodeAllocator(std.ch* self, std.cd* other)
	{
		return self;
	}

	internal static unsafe std.cd* moveFunctionAllocator(std.cd* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.cd* keepFunctionAllocator(std.cd* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Identical to exitApplicationOnError2.
	/// </summary>
	internal static unsafe void exitApplicationOnError3(br* _Obj, SmarxRuntime.SmarxException* exception)
	{
		System.Windows.Forms.Application.Exit();
		System.Threading.Thread.Sleep(50);
	}

	internal static unsafe br* keepExitHandler(br* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Writes nothing. _Val1 and handler are ignored, so the pair's bytes stay as they were before
	/// the call.
	/// </summary>
	internal static unsafe std.cg* initExitHandlerPair(std.cg* self, std._One_then_variadic_args_t tag, std.cd* _Val1, br* handler)
	{
		return self;
	}

	[SpecialName]
	internal static unsafe std.cd* copyFunctionAllocator(std.cd* self, std.cd* other)
	{
		return self;
	}

	/// <summary>
	/// Like initExitHandlerPair, it stores nothing.
	/// </summary>
	internal static unsafe std.cg* initExitHandlerPairCopy(std.cg* self, std._One_then_variadic_args_t tag, std.cd* _Val1, br* handler)
	{
		return self;
	}

	/// <summary>
	/// Stores nothing either, so a move leaves the source untouched.
	/// </summary>
	internal static unsafe std.cg* initExitHandlerPairMove(std.cg* self, std._One_then_variadic_args_t tag, std.cd* _Val1, br* handler)
	{
		return self;
	}

	/// <summary>
	/// Placement delete has nothing to free, because placement new allocated nothing.
	/// </summary>
	internal static unsafe void delete(void* ptr, void* place)
	{
	}

	/// <summary>
	/// The list is destroyed as an std.dc vector through asx.
	/// </summary>
	internal static unsafe void destroyLicenseList(std.cy* self)
	{
		asx((std.dc*)self);
	}

	internal static unsafe SmarxRuntime.SValue* assignValue(SmarxRuntime.SValue* self, SmarxRuntime.SValue* other)
	{
		// Copies the string part held at the start of SValue. Only that part is copied.
		assignString((std.ar*)self, (std.ar*)other);
		// Returns self for chaining. Fields after the string part keep their old values.
		return self;
	}

	internal static unsafe void invokeLicenseEvent(CheckBlock* block, SmarxRuntime.CBIOS.CryptoboxEventInfo* info)
	{
		// The first 8 bytes of the block are passed as a long key to InvokeEvent along with the
		// event info.
		CBIOS4NET.Protection.SmarxLicense.InvokeEvent(*(long*)block, info);
	}

	/// <summary>
	/// Copies 8 bytes from source into the block's first field, the same field invokeLicenseEvent
	/// later reads as the event key.
	/// </summary>
	internal static unsafe CheckBlock* initCheckBlock(CheckBlock* self, void** source)
	{
		*(long*)self = *(long*)source;
		return self;
	}

	/// <summary>
	/// Gives the ISmarxLicense pointer to the caller and zeroes the holder, so the holder no longer
	/// releases it.
	/// </summary>
	internal static unsafe SmarxRuntime.Protection.ISmarxLicense* releaseLicensePointer(std.cz* self)
	{
		long value = *(long*)self;
		*(long*)self = 0L;
		return (SmarxRuntime.Protection.ISmarxLicense*)value;
	}

	/// <summary>
	/// std.da is handled as std.de at the same address and passed to ath.
	/// </summary>
	internal static unsafe void destroyLicenseHolder(std.da* self)
	{
		ath((std.de*)self);
	}

	/// <summary>
	/// The move is done by atd on the two lists taken as std.dc vectors.
	/// </summary>
	internal static unsafe std.cy* moveLicenseList(std.cy* self, std.cy* _Right)
	{
		atd((std.dc*)self, (std.dc*)_Right);
		return self;
	}

	/// <summary>
	/// Destroys the vector through asx, as destroyLicenseList does.
	/// </summary>
	internal static unsafe void destroyLicenseVector(std.dc* self)
	{
		asx(self);
	}

	/// <summary>
	/// The first field of std.db holds the PrioritySmarxException pointer. This read does not
	/// change ownership.
	/// </summary>
	internal static unsafe SmarxRuntime.PrioritySmarxException* getPriorityException(std.db* self)
	{
		return *(SmarxRuntime.PrioritySmarxException**)self;
	}

	internal static unsafe std.ar* assignString(std.ar* self, std.ar* _Right)
	{
		// Self-assignment is a no-op. Otherwise the string is released first (aog with true and 0)
		// and then filled from _Right by bak.
		if (self != _Right)
		{
			aog(self, true, 0uL);
			bak(self, _Right);
		}
		// Returns self whether or not anything was copied, so self-assignment also returns the
		// same object.
		return self;
	}

	/// <summary>
	/// Passes the storage straight to ath.
	/// </summary>
	internal static unsafe void destroyLicenseStorage(std.de* self)
	{
		ath(self);
	}

	/// <summary>
	/// The slot is at offset 0 of std.df.
	/// </summary>
	internal static unsafe SmarxRuntime.Protection.ISmarxLicense** getLicenseSlot(std.df* self)
	{
		return (SmarxRuntime.Protection.ISmarxLicense**)self;
	}

	internal static unsafe std.dg* getLicenseSlotPair(std.df* self)
	{
		return (std.dg*)self;
	}

	/// <summary>
	/// Like getPriorityException, but for the std.dh wrapper.
	/// </summary>
	internal static unsafe SmarxRuntime.PrioritySmarxException* getHeldPriorityException(std.dh* self)
	{
		return *(SmarxRuntime.PrioritySmarxException**)self;
	}

	/// <summary>
	/// Reads the pointer without releasing it.
	/// </summary>
	internal static unsafe SmarxRuntime.Protection.ISmarxLicense* getLicensePointer(std.cz* self)
	{
		return *(SmarxRuntime.Protection.ISmarxLicense**)self;
	}

	/// <summary>
	/// The vector's first 8 bytes are its begin pointer, so copying them into result gives an
	/// iterator to the first element.
	/// </summary>
	internal static unsafe std.cu* getVectorBegin(std.dc* self, std.cu* result)
	{
		*(long*)result = *(long*)self;
		return result;
	}

	/// <summary>
	/// Does nothing. The allocator keeps no state to copy into the pair.
	/// </summary>
	internal static unsafe void initPairAllocator(std.az* self, std.av* _Al)
	{
	}

	internal static unsafe SmarxRuntime.Protection.ISmarxLicense** getLicenseSlot(std.di* self)
	{
		return (SmarxRuntime.Protection.ISmarxLicense**)self;
	}

	internal static unsafe std.dg* getLicenseSlotPair(std.di* self)
	{
		return (std.dg*)self;
	}

	internal static unsafe SmarxRuntime.Protection.ISmarxLicense** getLicenseSlotConst(std.df* self)
	{
		return (SmarxRuntime.Protection.ISmarxLicense**)self;
	}

	/// <summary>
	/// An iterator is only its position, so the target is the pointer stored in its first 8 bytes.
	/// </summary>
	internal static unsafe std.db* getIteratorTarget(std.dj* self)
	{
		return *(std.db**)self;
	}

	/// <summary>
	/// _Pvector is ignored. No link to the container is recorded, and only the position is stored.
	/// </summary>
	internal static unsafe std.cu* initVectorIterator(std.cu* self, std.db* _Parg, std._Container_base0* _Pvector)
	{
		*(std.db**)self = _Parg;
		return self;
	}

	/// <summary>
	/// Elements are 16 bytes each, so a count of 2 gives 32 bytes to aoc.
	/// </summary>
	internal static unsafe void deallocateExceptions(std.dk* self, std.db* _Ptr, ulong _Count)
	{
		aoc(_Ptr, _Count, 16uL);
	}

	/// <summary>
	/// The first-element pointer is at offset 0 of the storage.
	/// </summary>
	internal static unsafe std.db** getExceptionFirst(std.dm* self)
	{
		return (std.db**)self;
	}

	internal static unsafe std.db** getExceptionFirstConst(std.dm* self)
	{
		return (std.db**)self;
	}

	internal static unsafe std.dn* getExceptionStorage(std.dm* self)
	{
		return (std.dn*)self;
	}

	internal static unsafe std.dk* getExceptionAllocator(std.dm* self)
	{
		return (std.dk*)self;
	}

	/// <summary>
	/// Nothing is released here. Element memory goes back through the deallocate helpers.
	/// </summary>
	internal static unsafe void destroyExceptionStorage(std.dm* self)
	{
	}

	/// <summary>
	/// Same as the std.cu overload, but the result is an std.dj iterator.
	/// </summary>
	internal static unsafe std.dj* getVectorBegin(std.dc* self, std.dj* result)
	{
		*(long*)result = *(long*)self;
		return result;
	}

	/// <summary>
	/// _Pstring is ignored. Only the char position is stored.
	/// </summary>
	internal static unsafe std.cv* initStringIterator(std.cv* self, sbyte* _Parg, std._Container_base0* _Pstring)
	{
		*(sbyte**)self = _Parg;
		return self;
	}

	/// <summary>
	/// Returns the address it was given. The allocator is not read.
	/// </summary>
	internal static unsafe sbyte* addressOfChar(std.av* self, sbyte* _Val)
	{
		return _Val;
	}

	internal static unsafe sbyte* forwardChar(sbyte* _Val)
	{
		return _Val;
	}

	internal static unsafe SmarxRuntime.Protection.ISmarxLicense** getLicenseSlotConst(std.di* self)
	{
		return (SmarxRuntime.Protection.ISmarxLicense**)self;
	}

	internal static unsafe std.dn* getExceptionStorage(std.dr* self)
	{
		return (std.dn*)self;
	}

	internal static unsafe std.dk* getExceptionAllocator(std.dr* self)
	{
		return (std.dk*)self;
	}

	internal static unsafe std.dj* initVectorIterator(std.dj* self, std.db* _Parg, std._Container_base0* _Pvector)
	{
		*(std.db**)self = _Parg;
		return self;
	}

	internal static unsafe std.dn* getExceptionStorageConst(std.dm* self)
	{
		return (std.dn*)self;
	}

	/// <summary>
	/// Does nothing, so the two storages keep their own contents after this call.
	/// </summary>
	internal static unsafe void swapExceptionStorage(std.dm* self, std.dm* _Right)
	{
	}

	/// <summary>
	/// Uses the same 16-byte element size as deallocateExceptions.
	/// </summary>
	internal static unsafe void deallocateExceptionBlocks(std.ds* self, std.db* _Ptr, ulong _Count)
	{
		aoc(_Ptr, _Count, 16uL);
	}

	/// <summary>
	/// The std.cx form of initStringIterator. Again, only the position is kept.
	/// </summary>
	internal static unsafe std.cx* initStringIterator(std.cx* self, sbyte* _Parg, std._Container_base0* _Pstring)
	{
		*(sbyte**)self = _Parg;
		return self;
	}

	internal static unsafe void* getLicenseStorageAddress(std.de* self)
	{
		return self;
	}

	internal static unsafe std.dn* getExceptionStorageConst(std.dr* self)
	{
		return (std.dn*)self;
	}

	internal static unsafe std.dc* forwardLicenseVector(std.dc* _Arg)
	{
		return _Arg;
	}

	internal static unsafe SmarxRuntime.PrioritySmarxExceptionCompare* forwardExceptionCompare(SmarxRuntime.PrioritySmarxExceptionCompare* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.db* forwardExceptionPointer(std.db* _Ptr)
	{
		return _Ptr;
	}

	internal static unsafe std.dk* forwardExceptionAllocator(std.dk* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.dc* moveLicenseVector(std.dc* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Stateless allocators have nothing to swap.
	/// </summary>
	internal static unsafe void swapAllocators(std.av* _Left, std.av* _Right)
	{
	}

	internal static unsafe sbyte* moveChar(sbyte* _Val)
	{
		return _Val;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool iteratorsEqual(std.cx* self, std.cx* _Right)
	{
		// Iterators are equal when their 8-byte positions are equal.
		return *(long*)self == *(long*)_Right;
	}

	/// <summary>
	/// Example: if self is 3 bytes past _Right, the result is 3. If it is 3 bytes before, the
	/// result is -3.
	/// </summary>
	internal static unsafe long iteratorDistance(std.cx* self, std.cx* _Right)
	{
		// The result is a byte distance, self minus right; it is negative when self comes before
		// right.
		return *(long*)self - *(long*)_Right;
	}

	/// <summary>
	/// Same subtraction as above, across the std.cv and std.cx iterator types.
	/// </summary>
	internal static unsafe long iteratorDistance(std.cv* self, std.cx* _Right)
	{
		return *(long*)self - *(long*)_Right;
	}

	/// <summary>
	/// Returns the stored position.
	/// </summary>
	internal static unsafe sbyte* getIteratorPointer(std.cv* self)
	{
		return *(sbyte**)self;
	}

	/// <summary>
	/// Does nothing, so iterators from different strings are never rejected here.
	/// </summary>
	internal static unsafe void checkIteratorsCompatible(std.cx* self, std.cx* other)
	{
	}

	internal static unsafe sbyte* getIteratorPointer(std.cx* self)
	{
		return *(sbyte**)self;
	}

	/// <summary>
	/// Maps one set of open-mode bits to another. Example: _Mode 1 gives 0|2 = 2; _Mode 2 gives 4;
	/// _Mode 3 gives 0; _Mode 9 gives 2|8 = 10.
	/// </summary>
	internal static unsafe int convertOpenModeFlags(std.dw* self, int _Mode)
	{
		// Trace for _Mode 0: s becomes 4, bit 2 is clear so the result is 4|2, which is 6, and
		// bits 8 and 4 add nothing.
		int p = 0;
		int s;
		// Without bit 1 the result starts at 4; with it the result starts at 0.
		if ((_Mode & 1) != 0)
		{
			s = p;
		}
		else
		{
			s = 4;
		}
		p = s;
		// Bit 2 clear in _Mode sets bit 2 in the result, so the test is inverted.
		if ((_Mode & 2) == 0)
		{
			p |= 2;
		}
		if ((_Mode & 8) != 0)
		{
			p |= 8;
		}
		// Bit 4 of _Mode maps to 0x10 in the result.
		if ((_Mode & 4) != 0)
		{
			p |= 0x10;
		}
		// Trace for _Mode 5, which is 1|4: the start is 0, bit 2 is clear so 2 is added, and bit 4
		// adds 0x10, giving 18.
		return p;
	}

	internal static unsafe CheckBlock* forwardCheckBlock(CheckBlock* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.dk* moveExceptionAllocator(std.dk* _Arg)
	{
		return _Arg;
	}

	internal static unsafe void swapAllocators(std.av* _Left, std.av* _Right, std.cw tag)
	{
	}

	internal static unsafe std.db* getIteratorTarget(std.cu* self)
	{
		return *(std.db**)self;
	}

	internal static unsafe std.dk* copyExceptionAllocator(std.dk* self, std.dk* _Right)
	{
		return self;
	}

	internal static unsafe std.av* assignStringAllocator(std.av* self, std.av* _Right)
	{
		return self;
	}

	[SpecialName]
	internal static unsafe std.ds* copyExceptionBlockAllocator(std.ds* self, std.ds* other)
	{
		return self;
	}

	internal static unsafe CheckBlock* passCheckBlock(CheckBlock* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.db* moveExceptionPointer(std.db* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// The event-handler nodes are 16 bytes each. Pass the same count that was used to allocate
	/// them.
	/// </summary>
	internal static unsafe void deallocateEventHandlers(std.ed* self, std.ec* _Ptr, ulong _Count)
	{
		aoc(_Ptr, _Count, 16uL);
	}

	/// <summary>
	/// The check block sits at offset 0 of the std.ee pair.
	/// </summary>
	internal static unsafe CheckBlock* getEventHandlerValue(std.ee* self)
	{
		return (CheckBlock*)self;
	}

	internal static unsafe CheckBlock* getEventHandlerValueConst(std.ee* self)
	{
		return (CheckBlock*)self;
	}

	/// <summary>
	/// The allocator shares offset 0 with the check block.
	/// </summary>
	internal static unsafe std.cd* getEventHandlerAllocator(std.ee* self)
	{
		return (std.cd*)self;
	}

	internal static unsafe void deallocateEventHandlerNodes(std.ef* self, std.ec* _Ptr, ulong _Count)
	{
		aoc(_Ptr, _Count, 16uL);
	}

	internal static unsafe SmarxRuntime.CBIOS.CryptoboxEventInfo* forwardEventInfo(SmarxRuntime.CBIOS.CryptoboxEventInfo* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Always true. The block is not checked.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool isCheckBlockCallable(CheckBlock* _Arg)
	{
		return true;
	}

	internal static unsafe std.ed* rebindEventAllocator(std.ed* self, std.cd* _Right)
	{
		return self;
	}

	internal static unsafe std.ed* rebindEventAllocatorCopy(std.ed* self, std.cd* _Right)
	{
		return self;
	}

	internal static unsafe CheckBlock* getCheckBlock(CheckBlock* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// The tag only selects this overload. The key and info are passed on exactly as in the
	/// untagged form.
	/// </summary>
	internal static unsafe void invokeLicenseEvent(std.bs tag, CheckBlock* block, SmarxRuntime.CBIOS.CryptoboxEventInfo* info)
	{
		CBIOS4NET.Protection.SmarxLicense.InvokeEvent(*(long*)block, info);
	}

	internal static unsafe void swapRefCounts(std._Ref_count_base** _Left, std._Ref_count_base** _Right)
	{
		// Swaps through a temporary: the old left value goes to right after left takes right's
		// value.
		std._Ref_count_base* previous = *(std._Ref_count_base**)_Left;
		*(long*)_Left = *(long*)_Right;
		*(std._Ref_count_base**)_Right = previous;
	}

	/// <summary>
	/// Trace: Left holds A and Right holds B. previous is A, Left gets B, and Right gets A.
	/// </summary>
	internal static unsafe void swapPriorityExceptions(SmarxRuntime.PrioritySmarxException** _Left, SmarxRuntime.PrioritySmarxException** _Right)
	{
		SmarxRuntime.PrioritySmarxException* previous = *(SmarxRuntime.PrioritySmarxException**)_Left;
		*(long*)_Left = *(long*)_Right;
		*(SmarxRuntime.PrioritySmarxException**)_Right = previous;
	}

	internal static unsafe void* getLicenseStorageAddressConst(std.de* self)
	{
		return self;
	}

	internal static unsafe std.cd* getEventHandlerAllocatorConst(std.ee* self)
	{
		return (std.cd*)self;
	}

	internal static unsafe CheckBlock* moveCheckBlock(CheckBlock* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Same as invokeLicenseEvent. The block must not be null, because its first 8 bytes are read.
	/// </summary>
	internal static unsafe void invokeLicenseEvent2(CheckBlock* _Obj, SmarxRuntime.CBIOS.CryptoboxEventInfo* info)
	{
		CBIOS4NET.Protection.SmarxLicense.InvokeEvent(*(long*)_Obj, info);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool isCheckBlockCallable(CheckBlock* block, std.i tag)
	{
		return true;
	}

	internal static unsafe std.ef* rebindEventNodeAllocator(std.ef* self, std.cd* other)
	{
		return self;
	}

	internal static unsafe std._Ref_count_base** forwardRefCount(std._Ref_count_base** _Arg)
	{
		return _Arg;
	}

	internal static unsafe SmarxRuntime.PrioritySmarxException** forwardPriorityException(SmarxRuntime.PrioritySmarxException** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Identical to invokeLicenseEvent2.
	/// </summary>
	internal static unsafe void invokeLicenseEvent3(CheckBlock* _Obj, SmarxRuntime.CBIOS.CryptoboxEventInfo* info)
	{
		CBIOS4NET.Protection.SmarxLicense.InvokeEvent(*(long*)_Obj, info);
	}

	internal static unsafe CheckBlock* keepCheckBlock(CheckBlock* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Compares one byte from each pointer. Signedness does not matter for equality.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool bytesEqual(sbyte* _Left, sbyte* _Right)
	{
		return *_Left == *_Right;
	}

	internal static unsafe int getMetaValueOrZero(int* _Meta)
	{
		int num = *_Meta;
		int result;
		// -1 is mapped to 0 and every other value is returned unchanged. Example: -1 gives 0, and
		// 7 gives 7.
		if (num == -1)
		{
			result = 0;
		}
		else
		{
			result = num;
		}
		return result;
	}

	internal static unsafe sbyte metaToSByte(int* _Meta)
	{
		// Keeps only the low 8 bits. Example: 300 gives 44.
		return (sbyte)(*_Meta);
	}

	/// <summary>
	/// Compares the two int values, so two -1 values are equal.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool metaValuesEqual(int* _Left, int* _Right)
	{
		return *_Left == *_Right;
	}

	internal static unsafe int charToInt(sbyte* _Ch)
	{
		// Reads the byte as unsigned, so 0x80 through 0xFF give 128 through 255, never negative.
		// This keeps characters apart from the -1 end-of-file value.
		return (byte)(*_Ch);
	}

	internal static int getEndOfFileValue()
	{
		// -1 cannot collide with charToInt results, which always lie in 0 through 255.
		return -1;
	}

	/// <summary>
	/// Does nothing. There is no proxy to swap in this container form.
	/// </summary>
	internal static unsafe void swapContainerProxy(std._Container_base0* self, std._Container_base0* other)
	{
	}

	/// <summary>
	/// Does nothing. The parent is not recorded.
	/// </summary>
	internal static unsafe void adoptIterator(std._Iterator_base0* self, void* parent)
	{
	}

	/// <summary>
	/// Does nothing, so no iterators are marked invalid.
	/// </summary>
	internal static unsafe void orphanAllIterators(std._Container_base0* self)
	{
	}

	internal static unsafe std.ar* forwardString(std.ar* _Arg)
	{
		return _Arg;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool allocatorsEqual(std.au* left, std.au* right)
	{
		// All allocators of this kind compare equal, so memory from one may be freed through
		// another.
		return true;
	}

	/// <summary>
	/// Always true, like allocatorsEqual, so string memory may be freed through any std.av.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool stringAllocatorsEqual(std.av* _Left, std.av* _Right)
	{
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool stringAllocatorsDiffer(std.av* _Left, std.av* _Right)
	{
		// Always false, to match stringAllocatorsEqual, which is always true.
		return false;
	}

	/// <summary>
	/// Returns its argument unchanged.
	/// </summary>
	internal static unsafe std.av* forwardStringAllocator(std.av* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.av* copyStringAllocator(std.av* self, std.av* _Right)
	{
		return self;
	}

	internal static unsafe std.av* moveStringAllocator(std.av* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.au* forwardAllocator(std.au* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Nothing is copied from the std.au allocator, because both kinds keep no state.
	/// </summary>
	internal static unsafe std.av* convertAllocator(std.av* self, std.au* _Right)
	{
		return self;
	}

	[SpecialName]
	internal static unsafe std.au* copyAllocator(std.au* self, std.au* other)
	{
		return self;
	}

	/// <summary>
	/// Returns self. _Al is not read.
	/// </summary>
	internal static unsafe std.au* rebindAllocator(std.au* self, std.au* _Al)
	{
		return self;
	}

	internal static unsafe std.av* selectStringAllocator(std.av* self, std.av* source, std._Nil nil)
	{
		// Returns the source allocator and ignores self.
		return source;
	}

	internal static unsafe void destroyExceptionPtr(std.exception_ptr* self)
	{
		// The exception_ptr is released through the runtime. It must not be used after this call.
		__ExceptionPtrDestroy(self);
	}

	[SpecialName]
	internal static unsafe std.exception_ptr* copyExceptionPtr(std.exception_ptr* self, std.exception_ptr* _Rhs)
	{
		// The runtime copies the exception reference into self; both hold it afterwards.
		__ExceptionPtrCopy(self, _Rhs);
		return self;
	}

	/// <summary>
	/// The first 8 bytes are zeroed and other is not read, so a copied container starts with no
	/// iterator list.
	/// </summary>
	[SpecialName]
	internal static unsafe std._Container_base12* initContainerBase(std._Container_base12* self, std._Container_base12* other)
	{
		*(long*)self = 0L;
		// Returns self for chaining.
		return self;
	}

	internal static unsafe void copyIteratorParent(std._Iterator_base12* self, std._Container_base12* _Parent)
	{
		// A null parent leaves the iterator field unchanged.
		if (_Parent != null)
		{
			*(long*)self = *(long*)_Parent;
		}
	}

	/// <summary>
	/// Copies nothing from other. The three copyStreamObject overloads all return self unchanged.
	/// </summary>
	[SpecialName]
	internal static unsafe std.gw* copyStreamObject(std.gw* self, std.gw* other)
	{
		return self;
	}

	[SpecialName]
	internal static unsafe std.he* copyStreamObject(std.he* self, std.he* other)
	{
		return self;
	}

	[SpecialName]
	internal static unsafe std.ip* copyStreamObject(std.ip* self, std.ip* other)
	{
		return self;
	}

	/// <summary>
	/// Both exceptions go into one ModuleLoadExceptionHandlerException. nestedException may be
	/// null, which the catch-all path in releaseOnFailure passes.
	/// </summary>
	internal static void throwNestedLoadException(Exception innerException, Exception nestedException)
	{
		throw new ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
	}

	/// <summary>
	/// Always throws. The message is usually the text read back through getLoadFailureMessage.
	/// </summary>
	internal static void throwModuleLoadException(string errorMessage)
	{
		throw new ModuleLoadException(errorMessage);
	}

	/// <summary>
	/// Like the one-argument form, but it keeps the exception that caused the failure.
	/// </summary>
	internal static void throwModuleLoadException(string errorMessage, Exception innerException)
	{
		throw new ModuleLoadException(errorMessage, innerException);
	}

	/// <summary>
	/// Adds the handler to the module uninitializer. onUnloadRegistrationFailure uses this for
	/// onProcessUnload.
	/// </summary>
	internal static void registerUninitializer(EventHandler handler)
	{
		ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool __scrt_is_safe_for_managed_code()
	{
		int result;
		// Reasons 0 and 1 are treated as not safe for managed code; any larger value returns true.
		if (__scrt_native_dllmain_reason <= 1u)
		{
			result = 0;
		}
		else
		{
			result = 1;
		}
		// Example: reason 0 or 1 gives false, and reason 2 or 3 gives true.
		return (byte)result != 0;
	}

	/// <summary>
	/// Keeps a boxed int alive until this point and always reports 0.
	/// </summary>
	[SecuritySafeCritical]
	internal static unsafe int keepAliveCookie(void* cookie)
	{
		// Returns 0 whatever cookie is passed; the argument is not read.
		GC.KeepAlive((object)2147483647);
		return 0;
	}

	[SecuritySafeCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool isNativeShutdownPending()
	{
		int result;
		// Shutdown is pending in two cases. The first is bbp() true with aig cleared. The second
		// is bbq() true with aim cleared while native startup is still uninitialized.
		if ((bbp() && !aig) || (bbq() && !aim && __scrt_current_native_startup_state == __scrt_native_startup_state.uninitialized))
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool isNativeInitialized()
	{
		// Returns aie as it is. This method does not change it.
		return aie;
	}

	internal static void resetUnloadRegistrationCount()
	{
		// Setting this to 0 makes onProcessUnload skip its work until it is raised again.
		unloadRegistrationCount = 0;
	}

	internal static void resetNativeFlag()
	{
		// Clearing unloadInProgress lets the exchange in onProcessUnload succeed once more.
		unloadInProgress = 0;
	}

	internal static void resetPendingExit()
	{
		// Clears the pending-exit flag.
		hasPendingExit = false;
	}

	internal static void resetUnloadProgress()
	{
		// Puts unload progress back to NotStarted.
		unloadProgress = Progress.NotStarted;
	}

	internal static void resetMainInitProgress()
	{
		// Puts main initialization progress back to NotStarted.
		mainInitProgress = Progress.NotStarted;
	}

	internal static void resetExitProgress()
	{
		// Puts exit progress back to NotStarted.
		exitProgress = Progress.NotStarted;
	}

	internal static void resetAppDomainInitProgress()
	{
		// Puts appdomain initialization progress back to NotStarted.
		appDomainInitProgress = Progress.NotStarted;
	}

	[SecuritySafeCritical]
	internal static unsafe void onAppDomainInitFailure(LanguageSupport* support)
	{
		// bbt runs after the message is stored, so any failure it raises carries this appdomain
		// text.
		setLoadFailureMessage((KeyHandle*)support, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		// support must already hold a handle from allocateLanguageSupport, since
		// setLoadFailureMessage writes through it.
		bbt();
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe void onUnloadRegistrationFailure(LanguageSupport* support)
	{
		// onProcessUnload is still registered after this failure, so the exit work can run at
		// unload even though registration failed.
		setLoadFailureMessage((KeyHandle*)support, "The C++ module failed to load during registration for the unload events.\n");
		registerUninitializer(onProcessUnload);
	}

	[SecurityCritical]
	internal static void runAppExitCallback()
	{
		// Runs the app exit callbacks. onProcessUnload and releaseOnFailure both call this before
		// bck.
		_app_exit_callback();
	}

	[SecurityCritical]
	internal static unsafe int onCrtShutdown(void* cookie)
	{
		// The exit callbacks run first. After that, _cexit runs only if aij was set, and the
		// startup state is reset so a later start sees uninitialized.
		_exit_callback();
		// aig is cleared here, and isNativeShutdownPending tests it in its first condition.
		aig = false;
		// aij is cleared after _cexit, so a second shutdown call does not run _cexit again.
		if (aij)
		{
			_cexit();
			__scrt_current_native_startup_state = __scrt_native_startup_state.uninitialized;
			aij = false;
		}
		// aim is cleared on every call, whether or not _cexit ran. The result is always 0.
		aim = false;
		return 0;
	}

	[PrePrepareMethod]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	internal static void onProcessUnload(object sender, EventArgs e)
	{
		// Runs the exit work at most once per process. The exchange sets unloadInProgress to 1 and
		// yields the old value, so a second unload event sees 1 and skips. If
		// unloadRegistrationCount is zero, nothing was registered and the handler does nothing.
		if (unloadRegistrationCount != 0 && Interlocked.Exchange(ref unloadInProgress, 1) == 0)
		{
			// The decrement result is read before runAppExitCallback runs, so exit callbacks
			// always run. bck runs only when this drop takes aih to zero. Keep this order: if bck
			// ran first, the callbacks could run after it.
			bool flag = Interlocked.Decrement(ref aih) == 0;
			runAppExitCallback();
			if (flag)
			{
				bck();
			}
		}
	}

	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe void releaseOnFailure(LanguageSupport* support, Exception innerException)
	{
		// Undoes the increment made in startNativeModule after a load failure, with the same order
		// as onProcessUnload: decrement, then exit callbacks, then bck only at zero.
		try
		{
			// Balances the Interlocked.Increment in startNativeModule. Example: with aih at 1, it
			// drops to 0, so bck runs after the callbacks.
			int num = Interlocked.Decrement(ref aih);
			bool flag = num == 0;
			runAppExitCallback();
			if (flag)
			{
				bck();
			}
		}
		catch (Exception nestedException)
		{
			// A second failure during cleanup is thrown together with the first failure, so
			// neither is lost.
			throwNestedLoadException(innerException, nestedException);
		}
		catch
		{
			throwNestedLoadException(innerException, null);
		}
	}

	[SecurityCritical]
	internal static unsafe LanguageSupport* allocateLanguageSupport(LanguageSupport* support)
	{
		// Allocates the GCHandle that setLoadFailureMessage and getLoadFailureMessage use. Each
		// call must be matched by one freeLanguageSupport.
		allocManagedHandle((KeyHandle*)support);
		return support;
	}

	[SecurityCritical]
	internal static unsafe void freeLanguageSupport(LanguageSupport* support)
	{
		// Frees the handle and zeroes the slot. Reading the message after this gives an invalid
		// handle.
		freeManagedHandle((KeyHandle*)support);
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	internal static unsafe void startNativeModule(LanguageSupport* support)
	{
		// flag records whether aih was incremented, so the catch blocks only undo an increment
		// that actually happened.
		bool flag = false;
		// Prepares the catch blocks ahead of time, so the failure path can run even when memory is
		// short.
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			// The message is stored first, so a failure anywhere below reports it through
			// getLoadFailureMessage.
			setLoadFailureMessage((KeyHandle*)support, "The C++ module failed to load.\n");
			// The increment and the flag assignment sit in a finally block of a constrained
			// region. This stops a thread abort from landing between them and leaving aih raised
			// with flag still false.
			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
			}
			finally
			{
				Interlocked.Increment(ref aih);
				flag = true;
			}
			// Any exception from bch is turned into a ModuleLoadException that carries the stored
			// message. The count is released first when it was taken.
			bch(support);
		}
		catch (Exception innerException)
		{
			// Releases only when aih was raised. Otherwise the count would drop below its real
			// value.
			if (flag)
			{
				releaseOnFailure(support, innerException);
			}
			// The stored message is read after the release, so the ModuleLoadException carries the
			// text set before the failure.
			throwModuleLoadException(getLoadFailureMessage((KeyHandle*)support), innerException);
		}
		catch
		{
			if (flag)
			{
				releaseOnFailure(support, null);
			}
			throwModuleLoadException(getLoadFailureMessage((KeyHandle*)support), null);
		}
	}

	[SecuritySafeCritical]
	internal static unsafe string getLoadFailureMessage(KeyHandle* handle)
	{
		// The KeyHandle's first 8 bytes hold a GCHandle made by allocManagedHandle. Calling this
		// after freeManagedHandle has zeroed it makes an invalid handle.
		IntPtr intPtr = new IntPtr(*(long*)handle);
		GCHandle gCHandle = (GCHandle)intPtr;
		// The cast assumes the target is a string. If anything else was stored, the cast throws.
		return (string)gCHandle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe KeyHandle* setLoadFailureMessage(KeyHandle* handle, string value)
	{
		// Replaces the target of the existing handle, so no new handle is allocated and the
		// pointer stored in KeyHandle stays the same.
		IntPtr intPtr = new IntPtr(*(long*)handle);
		GCHandle gCHandle = (GCHandle)intPtr;
		gCHandle.Target = value;
		// Returns the same handle pointer, which is unchanged.
		return handle;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void freeManagedHandle(KeyHandle* handle)
	{
		IntPtr intPtr = new IntPtr(*(long*)handle);
		GCHandle gCHandle = (GCHandle)intPtr;
		// The handle is freed and the slot is zeroed, so a later read sees 0 rather than a
		// dangling handle. Each allocManagedHandle needs exactly one of these calls.
		gCHandle.Free();
		*(long*)handle = 0L;
	}

	[DebuggerStepThrough]
	[SecuritySafeCritical]
	internal static unsafe KeyHandle* allocManagedHandle(KeyHandle* handle)
	{
		// The handle starts with a null target; setLoadFailureMessage fills it later. It is a
		// normal (strong) handle, so the string it holds stays alive until Free.
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
		*(void**)handle = intPtr.ToPointer();
		// Returns the same KeyHandle, now holding the new handle in its first 8 bytes.
		return handle;
	}

	/// <summary>
	/// Returns null when no per-thread value is set; callers must check before unboxing.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe ValueType getThreadManagedValue()
	{
		// A null slot means no value has been set, and null is returned. Otherwise the slot is
		// treated as a GCHandle pointer and boxed as a ValueType.
		if (managedThreadValueSlot != null)
		{
			// Rebuilds a pointer-sized value from the stored raw pointer.
			IntPtr value = new IntPtr(managedThreadValueSlot);
			// GCHandle is a struct, so returning it as ValueType boxes it. Callers unbox it back
			// to GCHandle.
			return (ValueType)GCHandle.FromIntPtr(value);
		}
		return null;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void setThreadManagedValue(object value)
	{
		// The slot is cleared before bcw stores the new value, so a failure in bcw does not leave
		// the old pointer behind.
		managedThreadValueSlot = null;
		// bcw stores the value. Until it succeeds, the slot stays null and getThreadManagedValue
		// returns null.
		bcw(value);
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool hasThreadManagedValue()
	{
		// The result is true only if bcx returns a non-null object.
		int result;
		// Each call asks bcx again, so the answer follows whatever bcx returns right now.
		if (bcx() == null)
		{
			result = 0;
		}
		else
		{
			result = 1;
		}
		return (byte)result != 0;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static void incrementLockDepth()
	{
		// The first entry on a thread creates the per-thread object and starts the depth at 0, so
		// the increment below makes it 1.
		if (!hasThreadManagedValue())
		{
			// A fresh object is stored, and lockDepth starts from 0 only in this case.
			setThreadManagedValue(new object());
			lockDepth = 0;
		}
		// Example: on a first entry the depth goes from 0 to 1, and a nested entry raises it to 2.
		lockDepth = lockDepth + 1;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void decrementLockDepth()
	{
		// No check for underflow. Each decrement must pair with an earlier increment, or the depth
		// passes zero and bcy is never reached again.
		lockDepth = lockDepth + -1;
		// When the outermost level is released, bcy runs once.
		if (lockDepth == 0)
		{
			// bcy runs each time the count reaches 0, not only on the first release.
			bcy();
		}
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void enterNativeLock()
	{
		// Locks on the object returned by bcx. Enter and exit must see the same object, so the
		// per-thread value must not change while the lock is held.
		Monitor.Enter(bcx());
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void exitNativeLock()
	{
		// Must receive the same object that enterNativeLock locked on. Otherwise Monitor.Exit
		// throws because the thread does not own that lock.
		Monitor.Exit(bcx());
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool tryEnterNativeLock()
	{
		// This check matters because Monitor.Enter on a null object throws ArgumentNullException,
		// and bcx can return null.
		bool result = false;
		// Locks only when a per-thread value exists. Otherwise it returns false without locking,
		// and the caller must not call the exit path.
		if (hasThreadManagedValue())
		{
			enterNativeLock();
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Exits only when a per-thread value exists. It returns false without unlocking otherwise.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool tryExitNativeLock()
	{
		bool result = false;
		if (hasThreadManagedValue())
		{
			exitNativeLock();
			result = true;
		}
		return result;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ensureLockDepth()
	{
		// Raises the depth even if the check below fails, so a caller that gets false still needs
		// a matching releaseLockDepth.
		incrementLockDepth();
		// Example: with no per-thread value, incrementLockDepth creates one first, so this returns
		// true unless bcx still yields null.
		return hasThreadManagedValue();
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void releaseLockDepth()
	{
		// Matches every ensureLockDepth, whatever ensureLockDepth returned.
		decrementLockDepth();
	}

	/// <summary>
	/// Returns 1 only when the list was allocated.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe int _initatexit_m()
	{
		// Comparing the result with this true flag is the same as testing the result directly.
		bool flag = true;
		// Stays 0 when the allocation is skipped, so a 0 result tells the caller no list was made.
		int result = 0;
		// Allocation is skipped when no per-thread value is present, and 0 is returned.
		if (ensureLockDepth() == flag)
		{
			// 256 bytes hold 32 entries of 8-byte function pointers, which matches the capacity of
			// 32 set below.
			IntPtr intPtr = Marshal.AllocHGlobal(256);
			// The list start is stored encoded with EncodePointer, so every reader must call
			// DecodePointer before using it.
			akj = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
			// Start and end are equal, so the list begins empty.
			akn = akj;
			// akk is a count of entries, not bytes: 256 / 8 = 32.
			akk = 32uL;
			// 1 signals that the list now exists and is empty.
			result = 1;
		}
		return result;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe int _initatexit_app_domain()
	{
		bool flag = true;
		// Unlike _initatexit_m, this returns 1 even when the allocation is skipped, so callers
		// cannot tell whether the list exists.
		if (ensureLockDepth() == flag)
		{
			// 256 bytes give 32 slots of 8 bytes each. The begin pointer is encoded, and end
			// starts equal to it, so the list is empty.
			IntPtr intPtr = Marshal.AllocHGlobal(256);
			// Marshal.AllocHGlobal does not zero the memory, so slots hold no valid entries until
			// they are written.
			__onexitbegin_app_domain = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
			// End equals begin, so the appdomain list starts with no entries.
			__onexitend_app_domain = __onexitbegin_app_domain;
			// Capacity is 32 entries, matching the 256-byte allocation at 8 bytes each.
			__exit_list_size_app_domain = 32uL;
		}
		// The result is always 1, whichever branch ran.
		return 1;
	}

	/// <summary>
	/// Example: a count of -1 widens to 18446744073709551615 before it reaches the ulong overload.
	/// </summary>
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[SecurityCritical]
	internal static unsafe void __ehvec_dtor(void* ptr, ulong size, int count, delegate*<void*, void> destructor)
	{
		// Widens count to ulong and passes it to the other overload. A negative count becomes a
		// very large unsigned value.
		__ehvec_dtor(ptr, size, (ulong)count, destructor);
	}

	[DebuggerStepThrough]
	internal static ModuleHandle getCurrentModuleHandle()
	{
		// typeof(ThisModule).Module is the module that defines ThisModule, so the handle belongs
		// to this code's own module.
		return typeof(ThisModule).Module.ModuleHandle;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe delegate*<void*> resolveMethodPointer(delegate*<void*> methodToken)
	{
		// The function-pointer value is used as a metadata token, not as an address, and is
		// resolved against this module's handle. A pointer that is not a valid token makes the
		// resolve fail.
		IntPtr functionPointer = getCurrentModuleHandle().ResolveMethodHandle((int)(nint)methodToken).GetFunctionPointer();
		// The native address is taken as a function with no arguments that returns void*. The
		// resolved method must have that signature, or calling through the pointer is undefined.
		return (delegate*<void*>)functionPointer.ToPointer();
	}
}
