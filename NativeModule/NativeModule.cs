/*
 * Holds the managed side of a module that mixes native and managed code. It keeps static start-up
 * and unload state, declares the native routines it calls, and provides many small helpers that
 * work on raw native structures through pointers. Loading runs through CreateScope, LoadModule and
 * ReleaseScope, with a GCHandle-held message naming the stage that was running when a load fails.
 * OnDomainUnload and HandleFailure share the n3 counter, so only the caller that drops it to zero
 * runs final cleanup. Allocation helpers cap element counts so byte sizes fit in 64 bits, and
 * iterator helpers treat the first 8 bytes of each iterator as a raw pointer. The remaining
 * methods set up HTTP proxies, credentials and service clients, log messages, and return
 * HRESULT-style status codes.
 */
using System;
using System.Diagnostics;
using System.Net;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;

internal partial class NativeModule
{
    /// <summary>
    /// FixedAddressValueType gives the static field one fixed address, so native code can keep a
    /// pointer to it. ResetNativeInitState writes its default value back.
    /// </summary>
    [FixedAddressValueType]
    internal static vr.a nativeInitState;

    /// <summary>
    /// Fixed-address flag that ResetNativeInitialized sets back to false.
    /// </summary>
    [FixedAddressValueType]
    internal static bool nativeInitialized;

    /// <summary>
    /// Fixed-address state value that ResetProcessInitState returns to its default.
    /// </summary>
    [FixedAddressValueType]
    internal static vr.a processInitState;

    /// <summary>
    /// Fixed-address state value that ResetModuleInitState returns to its default.
    /// </summary>
    [FixedAddressValueType]
    internal static vr.a moduleInitState;

    /// <summary>
    /// Set to 1 by the first OnDomainUnload call through Interlocked.Exchange, so later unload
    /// events skip cleanup. Only ResetUnloadStarted clears it.
    /// </summary>
    [FixedAddressValueType]
    internal static int unloadStarted;

    /// <summary>
    /// OnDomainUnload does nothing while this is 0. ResetDomainInitialized sets it back to 0.
    /// </summary>
    [FixedAddressValueType]
    internal static int domainInitialized;

    /// <summary>
    /// Fixed-address state value that ResetDefaultDomainInitState returns to its default.
    /// </summary>
    [FixedAddressValueType]
    internal static vr.a defaultDomainInitState;

    /// <summary>
    /// Slot count of the on-exit table. InitializeOnExitTable sets it to 32, which is 256 bytes
    /// divided by 8-byte function pointers.
    /// </summary>
    [FixedAddressValueType]
    internal static ulong onExitCapacity;

    /// <summary>
    /// Holds the table address in the form EncodePointer produced, so it must pass through
    /// DecodePointer before it is dereferenced.
    /// </summary>
    [FixedAddressValueType]
    internal unsafe static delegate*<void>* onExitStart;

    /// <summary>
    /// Starts equal to onExitStart and is stored in the same encoded form.
    /// </summary>
    [FixedAddressValueType]
    internal unsafe static delegate*<void>* onExitCurrent;

    /// <summary>
    /// Counts AddLockReference calls not yet matched by ReleaseLockReference. It restarts at 0
    /// whenever a new lock object is created.
    /// </summary>
    [FixedAddressValueType]
    internal static int lockRefCount;

    /// <summary>
    /// Raw form of a GCHandle IntPtr; null means no handle. GetLockHandle rebuilds the GCHandle
    /// from it, and SetLockObject clears it before storing a new object.
    /// </summary>
    [FixedAddressValueType]
    internal unsafe static void* lockHandle;

    /// <summary>
    /// Reverses EncodePointer. The exit-table addresses stored by the initializers below are usable
    /// only after this call.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
    [SecurityCritical]
    [SuppressUnmanagedCodeSecurity]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    public unsafe extern static void* DecodePointer(void* p0);

    /// <summary>
    /// Used by InitializeAtExitTable and InitializeOnExitTable on the fresh table address before
    /// that address is stored in a static field.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
    [SuppressUnmanagedCodeSecurity]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    public unsafe extern static void* EncodePointer(void* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static char* GetBuffer(j5* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static i6* Duplicate(i6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Release(i6* p0);

    /// <summary>
    /// Declared extern with MethodImplOptions.Unmanaged and no DllImport, so the call goes straight
    /// to native code in the same module rather than through platform invoke.
    /// </summary>
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int GetCount(h1* p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static i6* GetFirst(h1* p0, i6* p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static h0 GetKind(h1* p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static i6* GetNext(h1* p0, i6* p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static hz GetState(h1* p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static i6* GetCurrent(h1* p0, i6* p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Destroy(h1* p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static h1* Assign(h1* p0, h1* p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static h1* Initialize(h1* p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe extern static bool IsEmpty(h1* p0);

    /// <summary>
    /// Returns null on failure. Every Allocate helper below reacts to null by calling
    /// ThrowBadAlloc.
    /// </summary>
    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void* AllocateMemory(ulong p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Compare(ik* p0, ik* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static char* ToWide(sbyte* p0, uint p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static uint GetLength(char* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Free(void* p0);

    /// <summary>
    /// Used by CheckResult for every HRESULT it does not route to ThrowOutOfMemory.
    /// </summary>
    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ThrowHResult(int p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ThrowOutOfMemory();

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static qe.a* Construct(qe.a* p0, ulong p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static char* GetConstBuffer(j5* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static i6* Append(i6* p0, char* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static j5* Construct(j5* p0, iw* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Destruct(j5* p0);

    /// <summary>
    /// Reads p2 bytes from stream p0 into buffer p1. Unlike Write, it returns no count.
    /// </summary>
    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Read(jm* p0, void* p1, uint p2);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ThrowBadAlloc();

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static ulong GetPosition(jm* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void SetPosition(jm* p0, ulong p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Trace(sbyte* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static iw* GetDefaultAllocator();

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void RaiseError(int p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static i6* Append(i6* p0, h0 p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static i6* Append(i6* p0, hz p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static h1* Copy(h1* p0, h1* p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Query(int p0, int p1, r6* p2);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Query(int p0, int* p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static int GetLastResult();

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void Reset();

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Report(int p0, char* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void WriteMessage(sbyte* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetMessage(int p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetName(int p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void* AllocateArray(ulong p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sq* Assign(sq* p0, sq* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Attach(void* p0, sw* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Destroy(tq* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static tq* Construct(tq* p0, int p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void CopyFrom(void* p0, void* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Destroy(sq* p0);

    /// <summary>
    /// Returns the number of bytes written. WriteExact compares that count with the requested
    /// count.
    /// </summary>
    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static uint Write(jm* p0, void* p1, uint p2);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Fail(int p0, char* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Clear(void* p0, int p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static int GetVersion();

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Close(void* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Compare(void* p0, void* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Invoke(void* p0, void* p1, int p2, void* p3);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void DeleteArray(void* p0);

    /// <summary>
    /// Returns an error code instead of throwing. CopyMemory turns that code into an exception.
    /// </summary>
    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int CopyMemoryChecked(void* p0, ulong p1, void* p2, ulong p3);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void ThrowInvalidArgument();

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void* MoveMemory(void* p0, void* p1, ulong p2);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void* GetHeap();

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void Exit(int p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void Terminate();

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void SetFlags(uint p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void RunAtExit();

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Register(vx* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static void Cleanup();

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Release(r1* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe extern static bool IsOpen(qt* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int GetStatus(qt* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static long GetLength(qt* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static long Seek(qt* p0, long p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static long GetTicks();

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static wj* CopyItem(wj* p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetText(wl.a* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Destroy(q6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Destroy(re* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Configure(re* p0, int p1, [MarshalAs(UnmanagedType.U1)] bool p2);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static q6* GetRoot(re* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static qx* Construct(qx* p0, q6* p1, [MarshalAs(UnmanagedType.U1)] bool p2, int p3);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Destroy(qx* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void MoveNext(qx* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static qx* Advance(qx* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int IndexOf(q6* p0, sbyte p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetName(q6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetValue(q6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetText(q6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetNamespace(q6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetPrefix(q6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void SetType(q6* p0, int p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void AddAttribute(q6* p0, sbyte* p1, sbyte* p2, sbyte* p3);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetTag(q6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void SetIndex(q6* p0, int p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void SetAttribute(q6* p0, sbyte* p1, sbyte* p2);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void SetAttribute(q6* p0, sbyte* p1, sbyte* p2, sbyte* p3);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* GetAttributes(q6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static re* Construct(re* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static q6* GetParent(q6* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static qx* GetChildren(re* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Reset(qx* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static long ReadText(q6* p0, sbyte* p1, long p2);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte GetStatus(re* p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Send(wy* p0, sbyte* p1, sbyte* p2, void* p3, uint p4);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Send(wy* p0, sbyte* p1, void* p2, uint p3);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Receive(wy* p0, sbyte* p1, sbyte* p2, xy* p3);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Receive(wy* p0, sbyte* p1, xy* p2);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* FindChar(sbyte* p0, int p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static p5* Format(wl* p0, p5* p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static wl.a* Construct(wl.a* p0, wl* p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Destruct(wl.a* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal extern static bool IsInitialized();

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static uint GetTickCount();

    /// <summary>
    /// Takes a source path followed by four buffer and capacity pairs, so each output buffer is
    /// bounded by the size passed after it.
    /// </summary>
    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int SplitPath(sbyte* p0, sbyte* p1, ulong p2, sbyte* p3, ulong p4, sbyte* p5, ulong p6, sbyte* p7, ulong p8);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static uint GetModuleFileName(ib* p0, sbyte* p1, uint p2);

    /// <summary>
    /// Bounded append. AppendPath calls it with a capacity of 260.
    /// </summary>
    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int AppendString(sbyte* p0, ulong p1, sbyte* p2);

    /// <summary>
    /// Bounded copy. CopyPath calls it with a capacity of 260.
    /// </summary>
    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int CopyString(sbyte* p0, ulong p1, sbyte* p2);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static sbyte* FindString(sbyte* p0, sbyte* p1);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Concat(sbyte* p0, p5* p1, p5* p2);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Store(sbyte** p0, sbyte* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Open(yw* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static ib* GetNativeModule(sbyte* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void Close(yx* p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
    internal extern static bool SetEnabled([MarshalAs(UnmanagedType.U1)] bool p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int GetValue(av p0, sbyte* p1, uint* p2);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void* AllocateObject(ulong p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static void FreeObject(void* p0);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal extern static int Translate(int p0);

    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static wl* Construct(wl* p0, sbyte* p1);

    [DllImport("", CallingConvention = CallingConvention.Cdecl, EntryPoint = "", SetLastError = true)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    internal unsafe extern static int Validate(i2* p0);

    /// <summary>
    /// Turns a failing HRESULT into an exception. Only the out-of-memory code is sent to
    /// ThrowOutOfMemory, and every other value goes to ThrowHResult.
    /// </summary>
    internal static void CheckResult(int result)
    {
        // -2147024882 is 0x8007000E read as a signed 32-bit integer.
        if (result == -2147024882)
        {
            ThrowOutOfMemory();
        }
        // Also reached for the out-of-memory code if ThrowOutOfMemory returns instead of throwing.
        ThrowHResult(result);
    }

    /// <summary>
    /// Reads the first 8 bytes of the structure as a byte length. A zero length returns null
    /// without allocating. Otherwise it allocates that many bytes with AllocateObject and returns
    /// what a produces from the length and the new buffer.
    /// </summary>
    internal unsafe static char* ToWideChars(@in* value)
    {
        ulong length = (ulong)(*(long*)value);
        if (length == 0uL)
        {
            return null;
        }
        return a(*(long*)value, AllocateObject(length));
    }

    /// <summary>
    /// True when the first 8 bytes, the field ToWideChars reads as the length, are zero.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool IsNull(@in* value)
    {
        return *(long*)value == 0L;
    }

    /// <summary>
    /// Reinterprets left as an ik pointer and returns the native Compare result unchanged, so the
    /// sign convention is Compare's.
    /// </summary>
    internal unsafe static int CompareTo(ip* left, ik* right)
    {
        return Compare((ik*)left, right);
    }

    /// <summary>
    /// Copies only the first 8 bytes, so an i4 is treated as a single pointer-sized value. Target
    /// is returned so calls can be chained.
    /// </summary>
    [SpecialName]
    internal unsafe static i4* Assign(i4* target, i4* source)
    {
        *(long*)target = *(long*)source;
        return target;
    }

    internal static int GetZero()
    {
        return 0;
    }

    /// <summary>
    /// Returns target without copying anything, so assigning one jn to another carries no data.
    /// </summary>
    [SpecialName]
    internal unsafe static jn* Assign(jn* target, jn* source)
    {
        return target;
    }

    /// <summary>
    /// Destroys the object in place, then frees its memory only when bit 0 of flags is set. Flags 0
    /// destroys only and leaves the storage to the caller; flags 1 destroys and frees. The returned
    /// pointer must not be dereferenced after a free.
    /// </summary>
    internal unsafe static void* DeleteScalar(h1* instance, uint flags)
    {
        Destroy(instance);
        if ((flags & 1u) != 0)
        {
            Free(instance);
        }
        return instance;
    }

    /// <summary>
    /// Constructs nothing and ignores size; the caller's storage is handed back as is.
    /// </summary>
    internal unsafe static void* PlacementNew(ulong size, void* place)
    {
        return place;
    }

    /// <summary>
    /// Empty counterpart of PlacementNew. The Construct helpers call it when a copy throws, and it
    /// releases nothing.
    /// </summary>
    internal unsafe static void PlacementDelete(void* memory, void* place)
    {
    }

    /// <summary>
    /// Maps an error number to an outcome. 0 and 80 are returned unchanged, 12 calls
    /// ThrowOutOfMemory, and 22, 34 and every other value call ThrowInvalidArgument.
    /// </summary>
    internal static int CheckErrno(int error)
    {
        switch (error)
        {
        case 0:
        case 80:
            return error;
        case 12:
            ThrowOutOfMemory();
            return error;
        case 22:
        case 34:
            ThrowInvalidArgument();
            break;
        default:
            ThrowInvalidArgument();
            ThrowInvalidArgument();
            break;
        }
        // Reached only when a throw helper above returns instead of throwing.
        ThrowOutOfMemory();
        return error;
    }

    /// <summary>
    /// Copies count bytes into a destination of destinationSize bytes through the checked native
    /// copy, then maps the returned code the same way CheckErrno does. Codes 0 and 80 return
    /// quietly.
    /// </summary>
    internal unsafe static void CopyMemory(void* destination, ulong destinationSize, void* source, ulong count)
    {
        int error = CopyMemoryChecked(destination, destinationSize, source, count);
        switch (error)
        {
        case 0:
        case 80:
            return;
        case 12:
            ThrowOutOfMemory();
            return;
        case 22:
        case 34:
            ThrowInvalidArgument();
            break;
        default:
            ThrowInvalidArgument();
            ThrowInvalidArgument();
            break;
        }
        ThrowOutOfMemory();
    }

    /// <summary>
    /// Identity helper: returns its argument untouched. The other AsPointer, Forward, Unwrap and
    /// AsReference overloads below behave the same way.
    /// </summary>
    internal unsafe static jk* AsPointer(jk* value)
    {
        return value;
    }

    /// <summary>
    /// Empty body, so destroying a jk does nothing. The Attach and Reset overloads for jk are empty
    /// as well.
    /// </summary>
    internal unsafe static void Destroy(jk* value)
    {
    }

    internal unsafe static void Attach(jk* value, jm* stream)
    {
    }

    /// <summary>
    /// Releases memory through the native Free with no destructor call. DeleteScalar is the helper
    /// that destroys first.
    /// </summary>
    internal unsafe static void Delete(void* memory)
    {
        Free(memory);
    }

    internal unsafe static void Reset(jk* value)
    {
    }

    internal unsafe static void Attach(jk* value, jn* other)
    {
    }

    /// <summary>
    /// Treats a short write as failure. If Write reports fewer bytes than count, for example 10 of
    /// 16, Fail(3, null) is called.
    /// </summary>
    internal unsafe static void WriteExact(jm* stream, void* buffer, uint count)
    {
        if (Write(stream, buffer, count) != count)
        {
            Fail(3, null);
        }
    }

    /// <summary>
    /// The native CopyFrom does the copy, and target is returned so calls can be chained.
    /// </summary>
    [SpecialName]
    internal unsafe static o9* Assign(o9* target, o9* source)
    {
        CopyFrom(target, source);
        return target;
    }

    /// <summary>
    /// A zero count returns destination without calling MoveMemory. Otherwise it returns whatever
    /// pointer MoveMemory returns.
    /// </summary>
    internal unsafe static sbyte* MoveChars(sbyte* destination, sbyte* source, ulong count)
    {
        sbyte* result;
        if (count == 0)
        {
            result = destination;
        }
        else
        {
            result = (sbyte*)MoveMemory(destination, source, count);
        }
        return result;
    }

    /// <summary>
    /// Copies exactly one byte.
    /// </summary>
    internal unsafe static void AssignChar(sbyte* target, sbyte* source)
    {
        *target = *source;
    }

    /// <summary>
    /// Empty body: a pv needs no teardown here.
    /// </summary>
    internal unsafe static void Destroy(pv* value)
    {
    }

    /// <summary>
    /// Returns target with nothing copied.
    /// </summary>
    [SpecialName]
    internal unsafe static pw* Assign(pw* target, pw* source)
    {
        return target;
    }

    /// <summary>
    /// Reinterprets the value as an sq and passes it to the native Destroy. The qp and qt.b
    /// overloads below do the same.
    /// </summary>
    internal unsafe static void Release(p4* value)
    {
        Destroy((sq*)value);
    }

    /// <summary>
    /// Compares addresses only, so two distinct objects with equal contents give false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool AreSame(qn* left, qn* right)
    {
        return (nint)left == (nint)right;
    }

    /// <summary>
    /// Reads the first 4 bytes of the structure as an int.
    /// </summary>
    internal unsafe static int GetValue(on* value)
    {
        return *(int*)value;
    }

    /// <summary>
    /// Same read as the on overload: the first 4 bytes as an int.
    /// </summary>
    internal unsafe static int GetValue(qo* value)
    {
        return *(int*)value;
    }

    internal unsafe static void Release(qp* value)
    {
        Destroy((sq*)value);
    }

    internal unsafe static void Release(qt.b* value)
    {
        Destroy((sq*)value);
    }

    /// <summary>
    /// Calls a with true and 0, the same call the DestroyElement, DestroyItem and DeleteScalar
    /// helpers use on p5 values.
    /// </summary>
    internal unsafe static void Clear(p5* text)
    {
        a(text, true, 0uL);
    }

    /// <summary>
    /// Passes through the native default allocator pointer.
    /// </summary>
    internal unsafe static iw* DefaultAllocator()
    {
        return GetDefaultAllocator();
    }

    internal unsafe static rp* AsPointer(rp* value)
    {
        return value;
    }

    /// <summary>
    /// Ignores owner and returns the allocator it was given.
    /// </summary>
    internal unsafe static rr* SelectAllocator(rq* owner, rr* allocator)
    {
        return allocator;
    }

    internal unsafe static rr* AsPointer(rr* value)
    {
        return value;
    }

    /// <summary>
    /// Count is ignored. The buffer goes straight to Free because allocation was a single
    /// AllocateMemory block.
    /// </summary>
    internal unsafe static void Deallocate(rr* allocator, sbyte* buffer, ulong count)
    {
        Free(buffer);
    }

    [SpecialName]
    internal unsafe static rp* Assign(rp* target, rp* source)
    {
        return target;
    }

    internal unsafe static void Deallocate(rp* allocator, sbyte* buffer, ulong count)
    {
        Free(buffer);
    }

    [SpecialName]
    internal unsafe static rv* Assign(rv* target, rv* source)
    {
        return target;
    }

    /// <summary>
    /// ulong.MaxValue minus 1, so one value stays below the full 64-bit range.
    /// </summary>
    internal unsafe static ulong MaxSize(p5* text)
    {
        return 18446744073709551614uL;
    }

    /// <summary>
    /// Elements are single bytes, so count is passed to AllocateMemory as the byte size unchanged.
    /// A zero count returns null without allocating. A null result calls ThrowBadAlloc, and the
    /// null return after it runs only if that helper returns.
    /// </summary>
    internal unsafe static sbyte* Allocate(rr* allocator, ulong count)
    {
        void* memory = null;
        if (count != 0)
        {
            memory = AllocateMemory(count);
            if (memory == null)
            {
                ThrowBadAlloc();
                return null;
            }
        }
        return (sbyte*)memory;
    }

    /// <summary>
    /// No cap is needed because each element is one byte and count is the byte size.
    /// </summary>
    internal unsafe static ulong MaxSize(rr* allocator)
    {
        return ulong.MaxValue;
    }

    /// <summary>
    /// Same rules as the rr overload: a zero count gives null, and a failed allocation calls
    /// ThrowBadAlloc.
    /// </summary>
    internal unsafe static sbyte* Allocate(rp* allocator, ulong count)
    {
        void* memory = null;
        if (count != 0)
        {
            memory = AllocateMemory(count);
            if (memory == null)
            {
                ThrowBadAlloc();
                return null;
            }
        }
        return (sbyte*)memory;
    }

    /// <summary>
    /// Same full 64-bit limit as the rr allocator, since elements are one byte.
    /// </summary>
    internal unsafe static ulong MaxSize(rp* allocator)
    {
        return ulong.MaxValue;
    }

    /// <summary>
    /// Same full 64-bit limit as MaxSize for this allocator.
    /// </summary>
    internal unsafe static ulong MaxLength(rp* allocator)
    {
        return ulong.MaxValue;
    }

    /// <summary>
    /// Copies the 8-byte pointer stored at source into target. A null target is skipped. The
    /// finally block calls PlacementDelete only when the copy throws before constructed is set, and
    /// PlacementDelete has an empty body.
    /// </summary>
    internal unsafe static void Construct(rr* allocator, sbyte** target, sbyte** source)
    {
        sbyte** place = target;
        bool constructed = false;
        try
        {
            if (target != null)
            {
                *(long*)target = *(long*)source;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                PlacementDelete(place, target);
            }
        }
    }

    /// <summary>
    /// Pointer elements need no teardown, so the body is empty.
    /// </summary>
    internal unsafe static void Destroy(rr* allocator, sbyte** target)
    {
    }

    internal unsafe static sbyte* AsPointer(sbyte* value)
    {
        return value;
    }

    /// <summary>
    /// The hint is ignored; the zero-count and failure rules match the allocator overloads above.
    /// </summary>
    internal unsafe static sbyte* Allocate(ulong count, sbyte* hint)
    {
        void* memory = null;
        if (count != 0)
        {
            memory = AllocateMemory(count);
            if (memory == null)
            {
                ThrowBadAlloc();
                return null;
            }
        }
        return (sbyte*)memory;
    }

    internal unsafe static sbyte** AsPointer(sbyte** value)
    {
        return value;
    }

    /// <summary>
    /// Same pointer copy and failure path as the rr overload above.
    /// </summary>
    internal unsafe static void Construct(rp* allocator, sbyte** target, sbyte** source)
    {
        sbyte** place = target;
        bool constructed = false;
        try
        {
            if (target != null)
            {
                *(long*)target = *(long*)source;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                PlacementDelete(place, target);
            }
        }
    }

    /// <summary>
    /// Empty body, like the rr overload.
    /// </summary>
    internal unsafe static void Destroy(rp* allocator, sbyte** target)
    {
    }

    /// <summary>
    /// Same pointer copy as Construct for rp, kept under a second name.
    /// </summary>
    internal unsafe static void ConstructElement(rp* allocator, sbyte** target, sbyte** source)
    {
        sbyte** place = target;
        bool constructed = false;
        try
        {
            if (target != null)
            {
                *(long*)target = *(long*)source;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                PlacementDelete(place, target);
            }
        }
    }

    /// <summary>
    /// Empty body: elements are plain pointers.
    /// </summary>
    internal unsafe static void DestroyElement(rp* allocator, sbyte** target)
    {
    }

    /// <summary>
    /// False only when ae1 holds uint.MaxValue.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool HasNativeState()
    {
        return ae1 != uint.MaxValue;
    }

    /// <summary>
    /// True only when ae1 is 1.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsNativeInitializing()
    {
        return ae1 == 1u;
    }

    /// <summary>
    /// True only when ae1 is 0.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsNativeUninitialized()
    {
        return ae1 == 0u;
    }

    /// <summary>
    /// True for uint.MaxValue and for any value other than 0 and 1. For example, ae1 = 2 gives true
    /// and ae1 = 1 gives false. It is false exactly when IsNativeUninitialized or
    /// IsNativeInitializing is true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsNativeReady()
    {
        if (ae1 == uint.MaxValue)
        {
            return true;
        }
        return ae1 != 1u && ae1 != 0u;
    }

    /// <summary>
    /// Keeps both exceptions, so a cleanup failure during HandleFailure does not hide the error
    /// that started the failed load.
    /// </summary>
    internal static void ThrowNestedLoadError(Exception primary, Exception nested)
    {
        throw new afp.ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", primary, nested);
    }

    /// <summary>
    /// Throws with the message alone and no inner exception.
    /// </summary>
    internal static void ThrowLoadError(string message)
    {
        throw new afp.ModuleLoadException(message);
    }

    /// <summary>
    /// LoadModule uses this overload, with the stage message and the caught exception as inner.
    /// </summary>
    internal static void ThrowLoadError(string message, Exception inner)
    {
        throw new afp.ModuleLoadException(message, inner);
    }

    /// <summary>
    /// Passes the handler to t9.b.a. RegisterUnloadEvents calls this with OnDomainUnload.
    /// </summary>
    internal static void RegisterUnloadHandler(EventHandler handler)
    {
        global::t9.b.a(handler);
    }

    /// <summary>
    /// Ignores cookie and always returns 0.
    /// </summary>
    [SecuritySafeCritical]
    internal unsafe static int KeepRuntimeAlive(void* cookie)
    {
        GC.KeepAlive(int.MaxValue);
        return 0;
    }

    /// <summary>
    /// True when cm() holds and nz is false, or when cl() holds, n2 is false and aey still has its
    /// default value. UninitializeNative clears nz and n2 and can reset aey, so this can report
    /// true again after it runs.
    /// </summary>
    [SecuritySafeCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool NeedsInitialization()
    {
        return (cm() && !nz) || (cl() && !n2 && aey == default(vu));
    }

    /// <summary>
    /// Returns the n1 flag unchanged.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsProcessInitialized()
    {
        return n1;
    }

    /// <summary>
    /// This and the Reset methods that follow each write one field back to its default with a plain
    /// store, with no Interlocked call and no lock.
    /// </summary>
    internal static void ResetDomainInitialized()
    {
        domainInitialized = 0;
    }

    internal static void ResetUnloadStarted()
    {
        unloadStarted = 0;
    }

    internal static void ResetNativeInitialized()
    {
        nativeInitialized = false;
    }

    internal static void ResetNativeInitState()
    {
        nativeInitState = default(vr.a);
    }

    internal static void ResetModuleInitState()
    {
        moduleInitState = default(vr.a);
    }

    internal static void ResetDefaultDomainInitState()
    {
        defaultDomainInitState = default(vr.a);
    }

    internal static void ResetProcessInitState()
    {
        processInitState = default(vr.a);
    }

    /// <summary>
    /// The message is stored before ci() runs, so a handler that later reads this scope's message
    /// sees this stage's text if ci() throws.
    /// </summary>
    [SecurityCritical]
    internal unsafe static void InitializeDefaultDomain(vn* scope)
    {
        // Overwrites the message held by the scope's GCHandle, which CreateScope must have
        // allocated first.
        SetMessage((vo*)scope, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        ci();
    }

    /// <summary>
    /// Stores the stage message first, then subscribes OnDomainUnload through
    /// RegisterUnloadHandler.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static void RegisterUnloadEvents(vn* scope)
    {
        SetMessage((vo*)scope, "The C++ module failed to load during registration for the unload events.\n");
        RegisterUnloadHandler(new EventHandler(OnDomainUnload));
    }

    /// <summary>
    /// Calls bt(). OnDomainUnload and HandleFailure both use it before the last-domain step.
    /// </summary>
    [SecurityCritical]
    internal static void RunUnloadCleanup()
    {
        bt();
    }

    /// <summary>
    /// Calls bw() and clears nz. If ob is set, it runs RunAtExit, then resets aey and clears ob, so
    /// the at-exit run happens once for each time ob is set. n2 is cleared last. Cookie is unused
    /// and the result is always 0.
    /// </summary>
    [SecurityCritical]
    internal unsafe static int UninitializeNative(void* cookie)
    {
        bw();
        nz = false;
        if (ob)
        {
            RunAtExit();
            aey = default(vu);
            ob = false;
        }
        n2 = false;
        return 0;
    }

    /// <summary>
    /// Runs cleanup at most once, and only after domainInitialized is nonzero.
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    [PrePrepareMethod]
    internal static void OnDomainUnload(object sender, EventArgs e)
    {
        // Exchange returns the previous value, so only the first call that finds unloadStarted at
        // 0 goes on. Later unload events see 1 and skip.
        if (domainInitialized != 0 && Interlocked.Exchange(ref unloadStarted, 1) == 0)
        {
            // n3 is incremented by LoadModule. The decrement is atomic, so exactly one caller sees
            // it reach zero, and only that caller runs b9() after the per-domain cleanup.
            bool lastDomain = Interlocked.Decrement(ref n3) == 0;
            RunUnloadCleanup();
            if (lastDomain)
            {
                b9();
            }
        }
    }

    /// <summary>
    /// Undoes the n3 increment that LoadModule made before the failure and runs the same cleanup as
    /// OnDomainUnload.
    /// </summary>
    [SecurityCritical]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [DebuggerStepThrough]
    internal unsafe static void HandleFailure(vn* scope, Exception primary)
    {
        try
        {
            bool lastDomain = Interlocked.Decrement(ref n3) == 0;
            RunUnloadCleanup();
            if (lastDomain)
            {
                b9();
            }
        }
        catch (Exception nested)
        {
            // Any exception raised by the cleanup itself is wrapped together with the primary one.
            ThrowNestedLoadError(primary, nested);
        }
    }

    /// <summary>
    /// Allocates the GCHandle behind the scope. It must run before SetMessage or GetMessageText and
    /// be paired with ReleaseScope.
    /// </summary>
    [SecurityCritical]
    internal unsafe static vn* CreateScope(vn* scope)
    {
        AllocateHandle((vo*)scope);
        return scope;
    }

    /// <summary>
    /// Frees the scope's GCHandle and zeroes its slot.
    /// </summary>
    [SecurityCritical]
    internal unsafe static void ReleaseScope(vn* scope)
    {
        FreeHandle((vo*)scope);
    }

    /// <summary>
    /// Load sequence: the stage message is set, the n3 increment is recorded, and the rest of the
    /// load runs in d(scope). On failure the increment is undone and a load exception carrying the
    /// stage text is thrown.
    /// </summary>
    [DebuggerStepThrough]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    internal unsafe static void LoadModule(vn* scope)
    {
        bool registered = false;
        // Marks the following try block as a constrained execution region.
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            SetMessage((vo*)scope, "The C++ module failed to load.\n");
            // An empty try with the work in finally means the increment and the registered flag
            // are set together. A thread abort cannot land between them, so HandleFailure
            // decrements only when the increment happened.
            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
            }
            finally
            {
                Interlocked.Increment(ref n3);
                registered = true;
            }
            // Runs the remaining load steps. Any exception from them reaches the catch below.
            d(scope);
        }
        catch (Exception error)
        {
            // If the failure came before the increment, there is nothing to undo.
            if (registered)
            {
                HandleFailure(scope, error);
            }
            // Uses whatever message was stored last on this scope, so the text names the stage
            // that was running. The original exception becomes the inner exception.
            ThrowLoadError(GetMessageText((vo*)scope), error);
        }
    }

    /// <summary>
    /// Allocates a GCHandle with a null target and stores its IntPtr in the first 8 bytes of
    /// handle. Any string later assigned through SetMessage stays alive until FreeHandle.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal unsafe static vo* AllocateHandle(vo* handle)
    {
        IntPtr value = GCHandle.ToIntPtr(GCHandle.Alloc(null));
        *(long*)handle = (long)value.ToPointer();
        return handle;
    }

    /// <summary>
    /// Rebuilds the GCHandle from the stored value, frees it, and zeroes the slot.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static void FreeHandle(vo* handle)
    {
        GCHandle gcHandle = GCHandle.FromIntPtr(new IntPtr(*(long*)handle));
        gcHandle.Free();
        *(long*)handle = 0L;
    }

    /// <summary>
    /// Replaces the handle's target with message and returns handle so calls can be chained.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static vo* SetMessage(vo* handle, string message)
    {
        GCHandle gcHandle = GCHandle.FromIntPtr(new IntPtr(*(long*)handle));
        gcHandle.Target = message;
        return handle;
    }

    /// <summary>
    /// Returns the stored string, or null if SetMessage was never called on this handle.
    /// </summary>
    [SecuritySafeCritical]
    internal unsafe static string GetMessageText(vo* handle)
    {
        GCHandle gcHandle = GCHandle.FromIntPtr(new IntPtr(*(long*)handle));
        return (string)gcHandle.Target;
    }

    /// <summary>
    /// Returns the GCHandle boxed as a ValueType, or null when lockHandle is null.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static ValueType GetLockHandle()
    {
        if (lockHandle != null)
        {
            return GCHandle.FromIntPtr(new IntPtr(lockHandle));
        }
        return null;
    }

    /// <summary>
    /// Clears lockHandle before passing the new object to a.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static void SetLockObject(object lockObject)
    {
        lockHandle = null;
        a(lockObject);
    }

    /// <summary>
    /// True whenever b7() returns a non-null object.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool HasLock()
    {
        return b7() != null;
    }

    /// <summary>
    /// Creates a new lock object and restarts the count at 0 only when none exists, then
    /// increments. The first call leaves lockRefCount at 1 and a second call leaves it at 2.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void AddLockReference()
    {
        if (!HasLock())
        {
            SetLockObject(new object());
            lockRefCount = 0;
        }
        lockRefCount++;
    }

    /// <summary>
    /// Each call must match an earlier AddLockReference. Reaching exactly 0 is what triggers b6().
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void ReleaseLockReference()
    {
        lockRefCount--;
        if (lockRefCount == 0)
        {
            b6();
        }
    }

    /// <summary>
    /// Monitor.Enter throws ArgumentNullException if b7() returns null, so HasLock should be true
    /// before this is called.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void EnterLock()
    {
        Monitor.Enter(b7());
    }

    /// <summary>
    /// Must run on the thread that entered the monitor, or Monitor.Exit throws
    /// SynchronizationLockException.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void ExitLock()
    {
        Monitor.Exit(b7());
    }

    /// <summary>
    /// Enters only when a lock object exists and returns whether it did. Callers should pair a true
    /// result with TryExitLock or ExitLock.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryEnterLock()
    {
        bool result = false;
        if (HasLock())
        {
            EnterLock();
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Exits only when a lock object exists. It does not check whether the current thread entered.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryExitLock()
    {
        bool result = false;
        if (HasLock())
        {
            ExitLock();
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Adds a reference, creating the lock object if needed, and reports whether a lock object
    /// exists afterwards.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool InitializeLock()
    {
        AddLockReference();
        return HasLock();
    }

    /// <summary>
    /// Undoes one InitializeLock.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void UninitializeLock()
    {
        ReleaseLockReference();
    }

    /// <summary>
    /// Builds the at-exit table only when InitializeLock succeeds. Otherwise it returns 0 and
    /// leaves the pu, pv and ps fields untouched.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static int InitializeAtExitTable()
    {
        int result = 0;
        if (InitializeLock())
        {
            // 256 bytes hold 32 function pointers of 8 bytes each.
            IntPtr table = Marshal.AllocHGlobal(256);
            // The address is stored encoded, so readers must call DecodePointer before using pu or
            // pv.
            pu = (delegate*<void>*)EncodePointer(table.ToPointer());
            pv = pu;
            // Capacity in slots, matching the 256-byte allocation.
            ps = 32uL;
            result = 1;
        }
        return result;
    }

    /// <summary>
    /// Same table set-up as InitializeAtExitTable but for the onExit fields. It returns 1 even when
    /// InitializeLock fails, in which case the fields keep their earlier values.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static int InitializeOnExitTable()
    {
        if (InitializeLock())
        {
            IntPtr table = Marshal.AllocHGlobal(256);
            onExitStart = (delegate*<void>*)EncodePointer(table.ToPointer());
            onExitCurrent = onExitStart;
            onExitCapacity = 32uL;
        }
        return 1;
    }

    /// <summary>
    /// Handle of the module that contains type v0, which ResolveFunction uses to resolve tokens.
    /// </summary>
    [DebuggerStepThrough]
    internal static ModuleHandle GetManagedModuleHandle()
    {
        return typeof(v0).Module.ModuleHandle;
    }

    /// <summary>
    /// The pointer value is treated as a metadata token, not an address. Its low 32 bits are
    /// resolved to a method of this module, and that method's native entry point is returned as the
    /// function pointer.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static delegate*<void*> ResolveFunction(delegate*<void*> token)
    {
        ModuleHandle moduleHandle = GetManagedModuleHandle();
        RuntimeMethodHandle methodHandle = moduleHandle.ResolveMethodHandle((int)(nint)token);
        IntPtr functionPointer = methodHandle.GetFunctionPointer();
        return (delegate*<void*>)functionPointer.ToPointer();
    }

    /// <summary>
    /// Compares single bytes.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool CharsEqual(sbyte* left, sbyte* right)
    {
        return *left == *right;
    }

    /// <summary>
    /// Keeps only the low 8 bits; for example 0x141 becomes 0x41.
    /// </summary>
    internal unsafe static sbyte ToChar(int* value)
    {
        return (sbyte)(*value);
    }

    /// <summary>
    /// Goes through byte so that a byte of 0xFF yields 255 rather than -1, which keeps it distinct
    /// from EndOfFile.
    /// </summary>
    internal unsafe static int ToInt(sbyte* value)
    {
        return (byte)(*value);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool IntsEqual(int* left, int* right)
    {
        return *left == *right;
    }

    /// <summary>
    /// Maps the -1 end marker to 0 and passes every other value through.
    /// </summary>
    internal unsafe static int NotEndOfFile(int* value)
    {
        if (*value != -1)
        {
            return *value;
        }
        return 0;
    }

    /// <summary>
    /// End marker value. ToInt never produces it for a real byte.
    /// </summary>
    internal static int EndOfFile()
    {
        return -1;
    }

    /// <summary>
    /// Empty body.
    /// </summary>
    internal unsafe static void Attach(pt* owner, void* value)
    {
    }

    /// <summary>
    /// Returns target with nothing copied.
    /// </summary>
    [SpecialName]
    internal unsafe static wu* Assign(wu* target, wu* source)
    {
        return target;
    }

    /// <summary>
    /// A null pointer gives null. Otherwise the bytes are read up to the first zero byte into a new
    /// string.
    /// </summary>
    internal unsafe static string ToManagedString(sbyte* text)
    {
        string result;
        if (text != null)
        {
            result = new string(text);
        }
        else
        {
            result = null;
        }
        return result;
    }

    /// <summary>
    /// Reads Exception.HResult by reflection and returns it only when it is negative, that is, a
    /// failure code.
    /// </summary>
    internal static int GetHResult(Exception exception)
    {
        try
        {
            // The lookup asks for non-public instance properties only. A null result falls through
            // to the fallback code.
            PropertyInfo propertyInfo = typeof(Exception).GetProperty("HResult", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.GetProperty);
            if (propertyInfo != null)
            {
                int hresult = (int)propertyInfo.GetValue(exception, null);
                // Zero and positive values are not treated as errors and fall through.
                if (hresult < 0)
                {
                    return hresult;
                }
            }
        }
        catch (Exception)
        {
        }
        // 0x8000FFFF, returned when the property is missing, reading it throws, or the value is
        // not negative.
        return -2147418113;
    }

    /// <summary>
    /// Uses reflection to set the private useUnsafeHeaderParsing field on System.Net's internal
    /// settings section.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool EnableUnsafeHeaderParsing()
    {
        // sc caches success, so once it is true the reflection is skipped. If any step below finds
        // null, sc stays false and the next call tries again.
        if (!sc)
        {
            Assembly assembly = Assembly.GetAssembly(typeof(System.Net.Configuration.SettingsSection));
            if (assembly != null)
            {
                Type type = assembly.GetType("System.Net.Configuration.SettingsSectionInternal");
                if (type != null)
                {
                    // Reads the static non-public Section property to get the live settings
                    // instance.
                    object section = type.InvokeMember("Section", BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.GetProperty, null, null, new object[0]);
                    if (section != null)
                    {
                        FieldInfo field = type.GetField("useUnsafeHeaderParsing", BindingFlags.Instance | BindingFlags.NonPublic);
                        if (field != null)
                        {
                            // Changes the field on that shared instance, so the setting applies to
                            // every later request that reads it.
                            field.SetValue(section, true);
                            sc = true;
                        }
                    }
                }
            }
        }
        return sc;
    }

    /// <summary>
    /// Parses semicolon-separated settings: host, port, then an optional user and password. Null,
    /// empty, or fewer than two fields gives null.
    /// </summary>
    internal unsafe static WebProxy CreateProxy(sbyte* settings)
    {
        if (settings != null && *settings != 0)
        {
            string text = new string(settings);
            // Trimming drops leading and trailing separators, so ";h;8080;" splits into the two
            // parts "h" and "8080".
            text = text.Trim(new char[1] { ';' });
            string[] parts = text.Split(new char[1] { ';' });
            if (parts.Length >= 2)
            {
                // Builds an http URI from the first two parts. A malformed host or port makes the
                // Uri constructor throw UriFormatException, which is not caught here.
                Uri address = new Uri(string.Format("http://{0}:{1}", parts[0], parts[1]));
                // The second argument tells the proxy to bypass local addresses.
                WebProxy proxy = new WebProxy(address, true);
                if (parts.Length >= 3)
                {
                    CredentialCache credentialCache = new CredentialCache();
                    // A missing fourth part gives an empty password; for example "h;8080;u" uses
                    // user "u" and password "".
                    NetworkCredential credentials = new NetworkCredential(parts[2], (parts.Length >= 4) ? parts[3] : "");
                    // The same credential is registered for both Basic and Digest, for the proxy
                    // address only.
                    credentialCache.Add(address, "Basic", credentials);
                    credentialCache.Add(address, "Digest", credentials);
                    proxy.UseDefaultCredentials = false;
                    proxy.Credentials = credentialCache;
                }
                else
                {
                    proxy.UseDefaultCredentials = false;
                    // With only a host and a port, the proxy uses the process's default
                    // credentials.
                    proxy.Credentials = CredentialCache.DefaultCredentials;
                }
                // The return value is ignored; the proxy is returned whether or not the setting
                // could be changed.
                EnableUnsafeHeaderParsing();
                return proxy;
            }
        }
        return null;
    }

    /// <summary>
    /// Checks that the response has data before parsing.
    /// </summary>
    internal unsafe static int ParseFulfillments(clm_win32.services.flexnet.LicenseService.getFulfillmentsQueryResponseType response, [MarshalAs(UnmanagedType.U1)] bool flag, ww* entitlements, ww* fulfillments)
    {
        int result = 0;
        // A null or empty responseData skips parsing and returns the fixed negative code below.
        if (response.responseData != null && response.responseData.Length > 0)
        {
            result = a(response.responseData, flag, entitlements, fulfillments);
        }
        else
        {
            result = -1878983661;
        }
        return result;
    }

    /// <summary>
    /// Runs the shared request routine with the default wx.a kind and no items.
    /// </summary>
    internal unsafe static int QueryActivation(sbyte* url, sbyte* account, int timeout, sbyte* secret, sbyte* proxy, ww* result, p5* error)
    {
        int status = a(url, account, timeout, secret, proxy, default(wx.a), (wv*)null, result, error);
        return status;
    }

    /// <summary>
    /// Parses the response text with ae3 and true. RequestActivation uses the same ae3.
    /// </summary>
    internal unsafe static int ParseActivation(wy* request, sbyte* response, ww* result, p5* error)
    {
        int status = a(request, ae3, response, true, result, error);
        return status;
    }

    /// <summary>
    /// Same routine as QueryActivation but with a request object and ae3 in place of a result list.
    /// </summary>
    internal unsafe static int RequestActivation(sbyte* url, sbyte* account, int timeout, sbyte* secret, sbyte* proxy, wy* request, p5* error)
    {
        int status = a(url, account, timeout, secret, proxy, default(wx.a), request, ae3, error);
        return status;
    }

    /// <summary>
    /// Same as QueryActivation except that the kind is wx.a.Return.
    /// </summary>
    internal unsafe static int QueryReturn(sbyte* url, sbyte* account, int timeout, sbyte* secret, sbyte* proxy, ww* result, p5* error)
    {
        int status = a(url, account, timeout, secret, proxy, wx.a.Return, (wv*)null, result, error);
        return status;
    }

    /// <summary>
    /// Passes the caller's items with the wx.a.Batch kind, the only query here that sends items.
    /// </summary>
    internal unsafe static int QueryBatch(sbyte* url, sbyte* account, int timeout, sbyte* secret, sbyte* proxy, wv* items, ww* result, p5* error)
    {
        int status = a(url, account, timeout, secret, proxy, wx.a.Batch, items, result, error);
        return status;
    }

    /// <summary>
    /// Same as ParseActivation but with ae5. RequestReturn uses the same ae5.
    /// </summary>
    internal unsafe static int ParseReturn(wy* request, sbyte* response, ww* result, p5* error)
    {
        int status = a(request, ae5, response, true, result, error);
        return status;
    }

    /// <summary>
    /// Request form with the Return kind and ae5.
    /// </summary>
    internal unsafe static int RequestReturn(sbyte* url, sbyte* account, int timeout, sbyte* secret, sbyte* proxy, wy* request, p5* error)
    {
        int status = a(url, account, timeout, secret, proxy, wx.a.Return, request, ae5, error);
        return status;
    }

    /// <summary>
    /// Skips the copy when target and source are the same object.
    /// </summary>
    internal unsafe static p5* Assign(p5* target, p5* source)
    {
        if (target != source)
        {
            b(target, source, 0uL, sl);
        }
        return target;
    }

    /// <summary>
    /// Appends source from offset 0 through a, with sl as the final argument.
    /// </summary>
    internal unsafe static p5* Append(p5* target, p5* source)
    {
        return a(target, source, 0uL, sl);
    }

    /// <summary>
    /// The iterator is a bare 8-byte pointer, and dereferencing returns it.
    /// </summary>
    internal unsafe static sbyte* Dereference(rz* iterator)
    {
        return (sbyte*)(*(long*)iterator);
    }

    /// <summary>
    /// Copies the vector's first 8 bytes, which hold its first element pointer, into result.
    /// </summary>
    internal unsafe static w4* GetBegin(wv* vector, w4* result)
    {
        *(long*)result = *(long*)vector;
        return result;
    }

    /// <summary>
    /// Copies the tree's first field, a node pointer, into the iterator. GetHead does the same.
    /// </summary>
    internal unsafe static wf* GetBegin(w6* tree, wf* result)
    {
        *(long*)result = *(long*)tree;
        return result;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool NotEqual(wf* left, wf* right)
    {
        return *(long*)left != *(long*)right;
    }

    internal unsafe static wj* Dereference(w4* iterator)
    {
        return (wj*)(*(long*)iterator);
    }

    /// <summary>
    /// Moves forward one wj, which is 408 bytes, the same size the Allocate helpers multiply by.
    /// For example, an iterator at address 1000 moves to 1408.
    /// </summary>
    internal unsafe static w4* Increment(w4* iterator)
    {
        *(long*)iterator = *(long*)iterator + 408;
        return iterator;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool NotEqual(w4* left, w4* right)
    {
        return *(long*)left != *(long*)right;
    }

    /// <summary>
    /// Frees the block whose pointer is held in the first 8 bytes, not the structure itself. The
    /// stale pointer is left in place.
    /// </summary>
    internal unsafe static void ReleaseStorage(w8* storage)
    {
        Free((void*)(*(long*)storage));
    }

    internal unsafe static void ReleaseStorage(w9* storage)
    {
        Free((void*)(*(long*)storage));
    }

    /// <summary>
    /// Unlike Assign, this does no self-assignment check and always calls b.
    /// </summary>
    internal unsafe static p5* AssignUnchecked(p5* target, p5* source)
    {
        return b(target, source, 0uL, sl);
    }

    internal unsafe static void Attach(rq* owner, rr* allocator)
    {
    }

    internal unsafe static rr* SelectAllocator(rr* current, rr* other)
    {
        return other;
    }

    /// <summary>
    /// The container is ignored. Only the position pointer is stored.
    /// </summary>
    internal unsafe static rz* Construct(rz* iterator, sbyte* position, r1* container)
    {
        *(long*)iterator = (long)position;
        return iterator;
    }

    /// <summary>
    /// Elements are single bytes, so this steps back one byte.
    /// </summary>
    internal unsafe static rz* Decrement(rz* iterator)
    {
        *(long*)iterator = *(long*)iterator - 1;
        return iterator;
    }

    /// <summary>
    /// Adding -offset moves the pointer back by offset bytes.
    /// </summary>
    internal unsafe static rz* Subtract(rz* iterator, long offset)
    {
        *(long*)iterator = *(long*)iterator + -offset;
        return iterator;
    }

    internal unsafe static sbyte* Dereference(oy* iterator)
    {
        return (sbyte*)(*(long*)iterator);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool AreEqual(oy* left, oy* right)
    {
        return *(long*)left == *(long*)right;
    }

    /// <summary>
    /// Empty body, so the elements in the range are not destroyed here.
    /// </summary>
    internal unsafe static void DestroyRange(wv* vector, wj* first, wj* last)
    {
    }

    internal unsafe static xf* SelectAllocator(xe* owner, xf* allocator)
    {
        return allocator;
    }

    /// <summary>
    /// Stores the node returned by b as the iterator.
    /// </summary>
    internal unsafe static wf* Find(w6* tree, wf* result, p5* key)
    {
        xi* node = b(tree, key);
        *(long*)result = (long)node;
        return result;
    }

    /// <summary>
    /// Returns the address of the first pointer slot in the node that the tree's first field points
    /// to.
    /// </summary>
    internal unsafe static xi** GetRoot(w6* tree)
    {
        return (xi**)(*(long*)tree);
    }

    /// <summary>
    /// Slot at byte offset 16 of that same node.
    /// </summary>
    internal unsafe static xi** GetRightmost(w6* tree)
    {
        return (xi**)(*(long*)tree + 16);
    }

    /// <summary>
    /// Slot at byte offset 8 of that same node.
    /// </summary>
    internal unsafe static xi** GetLeftmost(w6* tree)
    {
        return (xi**)(*(long*)tree + 8);
    }

    /// <summary>
    /// The comparer is ignored. Ordering comes from ats.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool IsLess(xg* comparer, p5* left, p5* right)
    {
        return ats(left, right);
    }

    internal unsafe static xg* SelectComparer(w8* owner, xg* comparer)
    {
        return comparer;
    }

    internal unsafe static xh* AsPointer(xh* value)
    {
        return value;
    }

    /// <summary>
    /// Frees the block whose pointer is held in the first 8 bytes.
    /// </summary>
    internal unsafe static void ReleaseStorage(xj* storage)
    {
        Free((void*)(*(long*)storage));
    }

    /// <summary>
    /// Only the node pointer is stored. The container argument is unused.
    /// </summary>
    internal unsafe static wf* Construct(wf* iterator, xi* node, xk* container)
    {
        *(long*)iterator = (long)node;
        return iterator;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool AreEqual(wf* left, wf* right)
    {
        return *(long*)left == *(long*)right;
    }

    internal unsafe static xi* Dereference(xl* iterator)
    {
        return (xi*)(*(long*)iterator);
    }

    internal unsafe static w4* Construct(w4* iterator, wj* position, r1* container)
    {
        *(long*)iterator = (long)position;
        return iterator;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool AreEqual(w4* left, w4* right)
    {
        return *(long*)left == *(long*)right;
    }

    /// <summary>
    /// Returns target without reading source.
    /// </summary>
    internal unsafe static rr* ConvertAllocator(rr* target, rp* source)
    {
        return target;
    }

    /// <summary>
    /// Keeps current and ignores other.
    /// </summary>
    internal unsafe static rp* CopyAllocator(rp* current, rp* other)
    {
        return current;
    }

    internal unsafe static rz* Add(rz* iterator, long offset)
    {
        *(long*)iterator = *(long*)iterator + offset;
        return iterator;
    }

    internal unsafe static oy* Construct(oy* iterator, sbyte* position, r1* container)
    {
        *(long*)iterator = (long)position;
        return iterator;
    }

    internal unsafe static oy* Decrement(oy* iterator)
    {
        *(long*)iterator = *(long*)iterator - 1;
        return iterator;
    }

    /// <summary>
    /// Elements are single bytes, so the byte difference is also the element count.
    /// </summary>
    internal unsafe static long Difference(oy* left, oy* right)
    {
        return *(long*)left - *(long*)right;
    }

    internal unsafe static void CheckCompatible(oy* left, oy* right)
    {
    }

    /// <summary>
    /// 45212608023797920 is ulong.MaxValue divided by 408 and rounded down, the largest wj count
    /// whose byte size still fits in 64 bits.
    /// </summary>
    internal unsafe static ulong MaxSize(wv* vector)
    {
        return 45212608023797920uL;
    }

    internal unsafe static xf* AsPointer(xf* value)
    {
        return value;
    }

    internal unsafe static wf* GetHead(w6* tree, wf* result)
    {
        *(long*)result = *(long*)tree;
        return result;
    }

    internal unsafe static p5* GetKey(w6* tree, p5* key)
    {
        return key;
    }

    internal unsafe static void Deallocate(xj* storage, xi* node)
    {
        Free(node);
    }

    internal unsafe static xs* SelectAllocator(xj* owner, xs* allocator)
    {
        return allocator;
    }

    internal unsafe static void Deallocate(xs* allocator, xi* node, ulong count)
    {
        Free(node);
    }

    internal unsafe static xi** GetNodePointer(xi* node)
    {
        return (xi**)node;
    }

    internal unsafe static xl* Construct(xl* iterator, xi* node, xk* container)
    {
        *(long*)iterator = (long)node;
        return iterator;
    }

    /// <summary>
    /// Builds a new flag set. Input bit 1 clear adds 4, bit 2 clear adds 2, bit 8 set adds 8, and
    /// bit 4 set adds 16. For example, flags 0 gives 6 and flags 15 gives 24.
    /// </summary>
    internal unsafe static int TranslateFlags(w7* owner, int flags)
    {
        int result = 0;
        if ((flags & 1) == 0)
        {
            result |= 4;
        }
        if ((flags & 2) == 0)
        {
            result |= 2;
        }
        if ((flags & 8) != 0)
        {
            result |= 8;
        }
        if ((flags & 4) != 0)
        {
            result |= 16;
        }
        return result;
    }

    internal unsafe static void CheckCompatible(w4* left, w4* right)
    {
    }

    internal unsafe static rp* SelectAllocator(rp* current, rp* other)
    {
        return other;
    }

    internal unsafe static oy* Add(oy* iterator, long offset)
    {
        *(long*)iterator = *(long*)iterator + offset;
        return iterator;
    }

    internal unsafe static xt* AsPointer(xt* value)
    {
        return value;
    }

    /// <summary>
    /// Allocates count wj elements of 408 bytes each.
    /// </summary>
    internal unsafe static wj* Allocate(xf* allocator, ulong count)
    {
        void* memory = null;
        if (count != 0)
        {
            // Counts above the cap leave memory null, so count * 408 never overflows before
            // reaching AllocateMemory and the oversized request ends in ThrowBadAlloc. For
            // example, count 2 requests 816 bytes.
            if (count <= 45212608023797920uL)
            {
                memory = AllocateMemory(count * 408);
            }
            if (memory == null)
            {
                ThrowBadAlloc();
            }
        }
        return (wj*)memory;
    }

    /// <summary>
    /// The count is ignored; one Free releases the whole block.
    /// </summary>
    internal unsafe static void Deallocate(xf* allocator, wj* items, ulong count)
    {
        Free(items);
    }

    internal unsafe static ulong MaxSize(xf* allocator)
    {
        return 45212608023797920uL;
    }

    internal unsafe static p5* Unwrap(p5* value)
    {
        return value;
    }

    internal unsafe static xs* AsPointer(xs* value)
    {
        return value;
    }

    internal unsafe static void Deallocate(xv* allocator, xi* node, ulong count)
    {
        Free(node);
    }

    internal unsafe static void Deallocate(xt* allocator, wj* items, ulong count)
    {
        Free(items);
    }

    /// <summary>
    /// Same 408-byte sizing, cap and failure path as the xf overload.
    /// </summary>
    internal unsafe static wj* Allocate(xt* allocator, ulong count)
    {
        void* memory = null;
        if (count != 0)
        {
            if (count <= 45212608023797920uL)
            {
                memory = AllocateMemory(count * 408);
            }
            if (memory == null)
            {
                ThrowBadAlloc();
            }
        }
        return (wj*)memory;
    }

    internal unsafe static ulong MaxSize(xt* allocator)
    {
        return 45212608023797920uL;
    }

    internal unsafe static xv* AsPointer(xv* value)
    {
        return value;
    }

    /// <summary>
    /// Advances in place through b and returns the same iterator.
    /// </summary>
    internal unsafe static wf* MoveNext(wf* iterator)
    {
        b((xl*)iterator);
        return iterator;
    }

    internal unsafe static ulong MaxLength(xt* allocator)
    {
        return 45212608023797920uL;
    }

    /// <summary>
    /// Nodes are 64 bytes. The cap 288230376151711743 is 2^58 - 1, so count * 64 stays within 64
    /// bits. For example, count 1 requests 64 bytes.
    /// </summary>
    internal unsafe static xi* Allocate(xs* allocator, ulong count)
    {
        void* memory = null;
        if (count != 0)
        {
            if (count <= 288230376151711743uL)
            {
                memory = AllocateMemory(count * 64);
            }
            if (memory == null)
            {
                ThrowBadAlloc();
            }
        }
        return (xi*)memory;
    }

    /// <summary>
    /// Same 64-byte node sizing and cap as the xs overload.
    /// </summary>
    internal unsafe static xi* Allocate(xv* allocator, ulong count)
    {
        void* memory = null;
        if (count != 0)
        {
            if (count <= 288230376151711743uL)
            {
                memory = AllocateMemory(count * 64);
            }
            if (memory == null)
            {
                ThrowBadAlloc();
            }
        }
        return (xi*)memory;
    }

    internal unsafe static p5* AsPointer(p5* value)
    {
        return value;
    }

    /// <summary>
    /// Allocators of this kind are never treated as different, so the result is always false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool NotEqual(rr* left, rr* right)
    {
        return false;
    }

    internal unsafe static wj* AsPointer(wj* value)
    {
        return value;
    }

    internal unsafe static p5* Forward(p5* value)
    {
        return value;
    }

    /// <summary>
    /// Releases the text through a with true and 0, the same call Clear uses.
    /// </summary>
    internal unsafe static void DestroyElement(xs* allocator, p5* text)
    {
        a(text, true, 0uL);
    }

    internal unsafe static void Destroy(t4* value)
    {
    }

    internal unsafe static xi** AsPointer(xi** value)
    {
        return value;
    }

    internal unsafe static void Destroy(xs* allocator, xi** node)
    {
    }

    /// <summary>
    /// Swaps two bytes through a temporary.
    /// </summary>
    internal unsafe static void SwapChars(sbyte* left, sbyte* right)
    {
        sbyte temporary = *left;
        *left = *right;
        *right = temporary;
    }

    /// <summary>
    /// The hint is ignored. Sizing and cap match the other wj allocators.
    /// </summary>
    internal unsafe static wj* Allocate(ulong count, wj* hint)
    {
        void* memory = null;
        if (count != 0)
        {
            if (count <= 45212608023797920uL)
            {
                memory = AllocateMemory(count * 408);
            }
            if (memory == null)
            {
                ThrowBadAlloc();
            }
        }
        return (wj*)memory;
    }

    /// <summary>
    /// The hint is ignored. Sizing and cap match the other 64-byte node allocators.
    /// </summary>
    internal unsafe static xi* Allocate(ulong count, xi* hint)
    {
        void* memory = null;
        if (count != 0)
        {
            if (count <= 288230376151711743uL)
            {
                memory = AllocateMemory(count * 64);
            }
            if (memory == null)
            {
                ThrowBadAlloc();
            }
        }
        return (xi*)memory;
    }

    /// <summary>
    /// Empty body; the tree is not touched.
    /// </summary>
    internal unsafe static void Construct(w6* tree, tz tag)
    {
    }

    /// <summary>
    /// Steps back in place through aug.
    /// </summary>
    internal unsafe static wf* MovePrevious(wf* iterator)
    {
        aug((xl*)iterator);
        return iterator;
    }

    /// <summary>
    /// Releases the buffer through auv.
    /// </summary>
    internal unsafe static void ReleaseBuffer(xy* buffer)
    {
        auv(buffer);
    }

    /// <summary>
    /// Copies the buffer's first 8 bytes, its start pointer, into result.
    /// </summary>
    internal unsafe static xz* GetBegin(xy* buffer, xz* result)
    {
        *(long*)result = *(long*)buffer;
        return result;
    }

    /// <summary>
    /// Empty body: byte elements need no teardown.
    /// </summary>
    internal unsafe static void DestroyRange(xy* buffer, byte* first, byte* last)
    {
    }

    internal unsafe static x0* AsPointer(x0* value)
    {
        return value;
    }

    internal unsafe static byte* Dereference(xz* iterator)
    {
        return (byte*)(*(long*)iterator);
    }

    internal unsafe static x2* SelectAllocator(x1* owner, x2* allocator)
    {
        return allocator;
    }

    /// <summary>
    /// Frees the whole buffer. The count is ignored.
    /// </summary>
    internal unsafe static void Deallocate(x2* allocator, byte* buffer, ulong count)
    {
        Free(buffer);
    }

    /// <summary>
    /// Stores the byte position; the container is unused.
    /// </summary>
    internal unsafe static xz* Construct(xz* iterator, byte* position, r1* container)
    {
        *(long*)iterator = (long)position;
        return iterator;
    }

    internal unsafe static byte* Dereference(x4* iterator)
    {
        return (byte*)(*(long*)iterator);
    }

    internal unsafe static void Deallocate(x0* allocator, byte* buffer, ulong count)
    {
        Free(buffer);
    }

    internal unsafe static x2* AsPointer(x2* value)
    {
        return value;
    }

    internal unsafe static x4* Construct(x4* iterator, byte* position, r1* container)
    {
        *(long*)iterator = (long)position;
        return iterator;
    }

    /// <summary>
    /// Every pair of these allocators compares equal.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool AreEqual(rr* left, rr* right)
    {
        return true;
    }

    internal unsafe static wj* Forward(wj* value)
    {
        return value;
    }

    internal unsafe static wj* AsReference(wj* value)
    {
        return value;
    }

    internal unsafe static wf* AsPointer(wf* value)
    {
        return value;
    }

    internal unsafe static bool* AsPointer(bool* value)
    {
        return value;
    }

    /// <summary>
    /// Every pair of these allocators compares equal.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool AreEqual(rp* left, rp* right)
    {
        return true;
    }

    /// <summary>
    /// Returns the default tag value, which callers such as CopyRange pass on.
    /// </summary>
    internal unsafe static wh GetCategory(wj* first, wj* last)
    {
        return default(wh);
    }

    internal unsafe static p5* AsReference(p5* value)
    {
        return value;
    }

    internal unsafe static void DestroyElement(xv* allocator, p5* text)
    {
        a(text, true, 0uL);
    }

    /// <summary>
    /// Passes the range to a with a null extra argument and the default category tag.
    /// </summary>
    internal unsafe static wj* CopyRange(wj* first, wj* last, wj* destination, xf* allocator)
    {
        return a(first, last, destination, allocator, null, default(wh));
    }

    internal unsafe static void Destroy(xv* allocator, xi** node)
    {
    }

    internal unsafe static sbyte* Forward(sbyte* value)
    {
        return value;
    }

    internal unsafe static xi** Forward(xi** value)
    {
        return value;
    }

    internal unsafe static void DestroyRange(byte* first, byte* last, x2* allocator)
    {
    }

    /// <summary>
    /// Same 2^58 - 1 cap as the 64-byte node allocators.
    /// </summary>
    internal unsafe static ulong MaxSize(w6* tree)
    {
        return 288230376151711743uL;
    }

    internal unsafe static ulong MaxSize(xs* allocator)
    {
        return 288230376151711743uL;
    }

    internal unsafe static ulong MaxSize(xv* allocator)
    {
        return 288230376151711743uL;
    }

    internal unsafe static ulong MaxLength(xv* allocator)
    {
        return 288230376151711743uL;
    }

    /// <summary>
    /// Destroys one wj through b; the allocator itself is not used.
    /// </summary>
    internal unsafe static void DestroyElement(xf* allocator, wj* item)
    {
        b(item);
    }

    /// <summary>
    /// Reinterprets the tree as a w9 and builds a node for key through a. The tag is ignored.
    /// </summary>
    internal unsafe static xi* CreateNode(w6* tree, tz tag, p5* key)
    {
        return a((w9*)tree, key);
    }

    internal unsafe static wf* Forward(wf* value)
    {
        return value;
    }

    internal unsafe static void DestroyItem(xv* allocator, p5* text)
    {
        a(text, true, 0uL);
    }

    /// <summary>
    /// Always returns null, whatever the item.
    /// </summary>
    internal unsafe static wj* EmptyItem(wj* item)
    {
        return null;
    }

    internal unsafe static void DestroyElement(xv* allocator, xi** node)
    {
    }

    /// <summary>
    /// Returns the default tag value for byte ranges.
    /// </summary>
    internal unsafe static wi GetCategory(byte* first, byte* last)
    {
        return default(wi);
    }

    internal unsafe static void DestroyRange(byte* first, byte* last, x2* allocator, wi category)
    {
    }

    /// <summary>
    /// Same rule as the other DeleteScalar overloads: the text is always released, and its memory
    /// is freed only when bit 0 of flags is set.
    /// </summary>
    internal unsafe static void* DeleteScalar(p5* text, uint flags)
    {
        a(text, true, 0uL);
        if ((flags & 1u) != 0)
        {
            Free(text);
        }
        return text;
    }

    internal unsafe static void DestroyElement(xt* allocator, wj* item)
    {
        b(item);
    }

    internal unsafe static void Deallocate(w9* storage, xi* node)
    {
        Free(node);
    }

    internal unsafe static void DestroyItem(xt* allocator, wj* item)
    {
        b(item);
    }

    /// <summary>
    /// Reinterprets the allocator as xv and constructs target from source through avj.
    /// </summary>
    internal unsafe static void Construct(xs* allocator, p5* target, p5* source)
    {
        avj((xv*)allocator, target, source);
    }

    internal unsafe static wj* Unwrap(wj* value)
    {
        return value;
    }

    /// <summary>
    /// Destroys through b, then frees only when bit 0 of flags is set.
    /// </summary>
    internal unsafe static void* DeleteScalar(wj* item, uint flags)
    {
        b(item);
        if ((flags & 1u) != 0)
        {
            Free(item);
        }
        return item;
    }

    internal unsafe static void Construct(xv* allocator, p5* target, p5* source)
    {
        avj(allocator, target, source);
    }

    /// <summary>
    /// Null or empty messages are dropped. Others are passed to yf.a with the Information entry
    /// type.
    /// </summary>
    internal unsafe static void LogInformation(sbyte* message)
    {
        if (message != null && *message != 0)
        {
            global::yf.a(new string(message), EventLogEntryType.Information);
        }
    }

    /// <summary>
    /// Same filtering as LogInformation, with the Warning entry type.
    /// </summary>
    internal unsafe static void LogWarning(sbyte* message)
    {
        if (message != null && *message != 0)
        {
            global::yf.a(new string(message), EventLogEntryType.Warning);
        }
    }

    /// <summary>
    /// Same filtering, with the Error entry type.
    /// </summary>
    internal unsafe static void LogError(sbyte* message)
    {
        if (message != null && *message != 0)
        {
            global::yf.a(new string(message), EventLogEntryType.Error);
        }
    }

    internal unsafe static sbyte* FindSubstring(sbyte* text, sbyte* pattern)
    {
        return FindString(text, pattern);
    }

    /// <summary>
    /// Wraps a Win32 error code as an HRESULT. Values that are 0 or negative as an int pass through
    /// unchanged. Others keep their low 16 bits, get facility 7 and the failure bit; for example 5
    /// becomes 0x80070005.
    /// </summary>
    internal static int HResultFromWin32(uint error)
    {
        uint result;
        if ((int)error <= 0)
        {
            result = error;
        }
        else
        {
            result = (error & 0xFFFFu) | 0x70000u | 0x80000000u;
        }
        return (int)result;
    }

    internal unsafe static wu* AsPointer(wu* value)
    {
        return value;
    }

    internal unsafe static void Destroy(wu* value)
    {
    }

    /// <summary>
    /// Treats the buffer as 260 bytes; CopyString's result code is returned unchanged.
    /// </summary>
    internal unsafe static int CopyPath(yi* buffer, sbyte* source)
    {
        return CopyString((sbyte*)buffer, 260uL, source);
    }

    /// <summary>
    /// Appends within the same 260-byte bound.
    /// </summary>
    internal unsafe static int AppendPath(yi* buffer, sbyte* source)
    {
        return AppendString((sbyte*)buffer, 260uL, source);
    }

    /// <summary>
    /// Creates the service client and sets its credentials and proxy. It returns 0 on success, and
    /// 0x80070057 as a signed value when the URL is empty or the credentials are malformed.
    /// </summary>
    internal unsafe static int CreateSapService(sbyte* serviceUrl, sbyte* credentials, int timeout, sbyte* proxySettings, ref clm_win32.services.sap.ZFNOCLMService service)
    {
        // Rejected before anything is created, so service keeps its previous value.
        if (serviceUrl == null || *serviceUrl == 0)
        {
            return -2147024809;
        }
        string url = new string(serviceUrl);
        // The service is assigned before the credentials are checked, so on a credential failure
        // the caller still holds a client without credentials.
        service = new clm_win32.services.sap.ZFNOCLMService(url, timeout);
        string account;
        if (credentials != null)
        {
            account = new string(credentials);
        }
        else
        {
            account = null;
        }
        // Splits "user:password" on ':'. "u:p" gives two parts and passes. "u:p:x" gives three and
        // fails. "u:" fails because the second part is empty. Null credentials also fail.
        string[] parts = (account != null) ? account.Split(new char[1] { ':' }) : null;
        if (parts == null || parts.Length != 2 || string.IsNullOrEmpty(parts[0]) || string.IsNullOrEmpty(parts[1]))
        {
            return -2147024809;
        }
        service.Credentials = new NetworkCredential(parts[0], parts[1]);
        // Only drops the local references. The strings stay in memory until the garbage collector
        // reclaims them.
        parts[1] = null;
        parts[0] = null;
        parts = null;
        account = null;
        // Credentials are sent with the first request instead of waiting for an authentication
        // challenge.
        service.PreAuthenticate = true;
        // A proxy is set only for non-empty settings. CreateProxy can still return null when there
        // are fewer than two fields.
        if (proxySettings != null && *proxySettings != 0)
        {
            service.Proxy = CreateProxy(proxySettings);
        }
        return 0;
    }

    /// <summary>
    /// The value sits at byte offset 32 of the node the iterator points to.
    /// </summary>
    internal unsafe static p5* GetValue(wf* iterator)
    {
        return (p5*)(*(long*)iterator + 32);
    }

    /// <summary>
    /// Same lookup, sign check and 0x8000FFFF fallback as GetHResult.
    /// </summary>
    internal static int GetErrorCode(Exception exception)
    {
        try
        {
            PropertyInfo propertyInfo = typeof(Exception).GetProperty("HResult", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.GetProperty);
            if (propertyInfo != null)
            {
                int hresult = (int)propertyInfo.GetValue(exception, null);
                if (hresult < 0)
                {
                    return hresult;
                }
            }
        }
        catch (Exception)
        {
        }
        return -2147418113;
    }

    /// <summary>
    /// An empty or null text returns 0x80070057 as a signed value. Otherwise the text becomes a y1
    /// handler, and the status from its a call with flags and result is returned.
    /// </summary>
    internal unsafe static int ProcessRequest(sbyte* text, uint flags, p5* result)
    {
        if (text == null || *text == 0)
        {
            return -2147024809;
        }
        y1 handler = new y1(new string(text));
        return handler.a(flags, result);
    }
}
