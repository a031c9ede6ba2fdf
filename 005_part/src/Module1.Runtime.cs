// The C++/CLI module's own runtime pieces that Module1 and 001's std shells call: the module start-up
// state, its holder and exception types, and the declarations of its native helpers (their code is
// native and is not rebuilt; no job reaches them).
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using d;

namespace d
{
    /// <summary>Holds a GC handle in its first pointer-sized slot.</summary>
    internal struct GCHandleHolder
    {
        /// <summary>
        /// An IntPtr, so the slot is pointer-sized on both 32-bit and 64-bit.
        /// </summary>
        public IntPtr m_Handle;
    }
}

internal struct LanguageSupport
{
    /// <summary>
    /// The only field, so the holder's handle sits at offset 0 of the struct passed to
    /// InitializeLanguageSupport.
    /// </summary>
    public GCHandleHolder m_Holder;
}

/// <summary>
/// Values 0, 1 and 2 in declared order; a field of this type starts as __uninitialized.
/// </summary>
internal enum __enative_startup_state
{
    __uninitialized,
    __initializing,
    __initialized
}

internal static class Progress
{
    /// <summary>
    /// NotStarted, Started and Completed are 0, 1 and 2.
    /// </summary>
    internal enum State
    {
        NotStarted,
        Started,
        Completed
    }
}

/// <summary>
/// 4 + 2 + 2 + 8 bytes, the Windows GUID layout. Data4 is a fixed buffer, which is why the struct
/// is unsafe.
/// </summary>
internal unsafe struct _GUID
{
    public uint Data1;
    public ushort Data2;
    public ushort Data3;
    public fixed byte Data4[8];
}

/// <summary>
/// Two pointers, the exception record first and the context record second.
/// </summary>
internal struct _EXCEPTION_POINTERS
{
    public IntPtr ExceptionRecord;
    public IntPtr ContextRecord;
}

internal class ThisModule
{
}

internal class ModuleLoadException : Exception
{
    public ModuleLoadException(string message) : base(message) { }
    public ModuleLoadException(string message, Exception innerException) : base(message, innerException) { }
}

internal class ModuleLoadExceptionHandlerException : ModuleLoadException
{
    /// <summary>
    /// The inner exception slot is taken by innerException, so the nested one is kept in its own
    /// property.
    /// </summary>
    public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException)
        : base(message, innerException)
    {
        NestedException = nestedException;
    }

    public Exception NestedException { get; private set; }
}

/// <summary>Runs the module's unload handlers when the domain unloads or the process exits.</summary>
internal class ModuleUninitializer
{
    /// <summary>
    /// The single instance, created when the type is initialized.
    /// </summary>
    internal static readonly ModuleUninitializer _ModuleUninitializer = new ModuleUninitializer();

    internal void AddHandler(EventHandler handler)
    {
        // The same handler goes on both events, so it runs on whichever of them the runtime
        // raises.
        AppDomain.CurrentDomain.DomainUnload += handler;
        AppDomain.CurrentDomain.ProcessExit += handler;
    }
}

internal partial class Module1
{
    /// <summary>
    /// FixedAddressValueType gives the static a fixed address for its lifetime. It starts at
    /// uint.MaxValue, not 0.
    /// </summary>
    [FixedAddressValueType]
    internal static uint __native_dllmain_reason = uint.MaxValue;

    [FixedAddressValueType]
    internal static uint __native_vcclrit_reason = uint.MaxValue;

    /// <summary>
    /// These statics start at their defaults: __uninitialized, false and 0.
    /// </summary>
    internal static __enative_startup_state __native_startup_state;
    internal static bool PerProcessInitialized;
    internal static bool DomainInitialized;
    internal static bool NativeInitialized;
    internal static bool OwnsNativeStartup;
    internal static int DomainCount;
    internal static uint __exit_list_size;
    /// <summary>
    /// Pointers to a sequence of parameterless function pointers, one for its beginning and one for
    /// its end; both are null until assigned.
    /// </summary>
    internal unsafe static delegate*<void>* __onexitbegin_m;
    internal unsafe static delegate*<void>* __onexitend_m;

    /// <summary>
    /// Unmanaged means the body is native code and not a P/Invoke; U1 marshals the returned bool as
    /// one byte.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool HasPerProcessState();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool HasNativeState();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void RunDefaultDomainInitialization();

    /// <summary>
    /// Takes a pointer to a LanguageSupport, so the caller must keep the struct at a fixed address
    /// during the call.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal unsafe static extern void InitializeLanguageSupport(LanguageSupport* support);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void UninitializeDefaultDomain();

    /// <summary>
    /// StoreLockObject, GetLockObject and DestroyLockObject share one lock object between them.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void StoreLockObject(object value);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern object GetLockObject();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void DestroyLockObject();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void _app_exit_callback();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void _exit_callback();

    /// <summary>
    /// The triangulator is passed as an int, with a pointer to its indices.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal unsafe static extern void AddTriangle(int triangulator, int* indices);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal unsafe static extern void CopyDMMWideString(AcDMMWideString* target, AcDMMWideString* source);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal unsafe static extern void DestroyDMMWideString(AcDMMWideString* target);

    /// <summary>
    /// Each Assign helper takes the target before the source, the same order as the DMM string
    /// copy.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal unsafe static extern void AssignChunkHandle(std.ChunkHandle* target, std.ChunkHandle* source);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal unsafe static extern void AssignNodeRef(std.NodeRef* target, std.NodeRef* source);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal unsafe static extern void AssignValueRef(std.ValueRef* target, std.ValueRef* source);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal unsafe static extern void AssignSlotRef(std.SlotRef* target, std.SlotRef* source);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal unsafe static extern void AssignKeyRef(std.KeyRef* target, std.KeyRef* source);
}
