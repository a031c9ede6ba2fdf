using System;
using System.Runtime.InteropServices;
using ZaldeLix.Host;

/// <summary>
/// What the native layer imported from outside the product: the C and C++ runtime (operator new[]
/// and delete[], the bounds-checked copies), ATL's string, the CAD's string and base classes, and
/// the resbuf release. Each forwards to its stand-in.
/// </summary>
internal partial class Module1
{
    internal static unsafe int memcpy_s(void* dest, uint destSize, void* src, uint count) => CRuntime.memcpy_s(dest, destSize, src, count);

    internal static unsafe int memmove_s(void* dest, uint destSize, void* src, uint count) => CRuntime.memmove_s(dest, destSize, src, count);

    internal static unsafe int wcscpy_s(char* dest, uint destSize, char* src) => CRuntime.wcscpy_s(dest, destSize, src);

    internal static unsafe void* NewArray(uint size) => CRuntime.malloc(size);

    internal static unsafe void DeleteArray(void* block) => CRuntime.free(block);

    internal static unsafe void DeleteArray(uint block) => CRuntime.free((void*)block);

    internal static unsafe void DeleteSingle(void* block) => CRuntime.free(block);

    // A release-build container tracks no iterators, so there is nothing to orphan.
    internal static unsafe void OrphanAll(std._Container_base0* container) { }

    internal static unsafe ATL.cw* AtlStringInit(ATL.cw* str) { CRuntime.StringInit((char**)str); return str; }

    internal static unsafe void AtlStringFree(ATL.cw* str) => CRuntime.StringFree((char**)str);

    internal static unsafe char* ZcStringBuffer(ZcString* str) => CRuntime.StringChars((char**)str);

    internal static unsafe ZcString* ZcStringAssign(ZcString* str, ZcString* other) { CRuntime.StringAssign((char**)str, *(char**)other); return str; }

    // Base destructors of the CAD's classes: a stand-in object's only state is the handle in its
    // first slot to the managed object that plays it; a reactor base holds nothing.
    internal static unsafe void DestructBase(void* obj)
    {
        IntPtr handle = *(IntPtr*)obj;
        *(IntPtr*)obj = IntPtr.Zero;
        if (handle != IntPtr.Zero)
            GCHandle.FromIntPtr(handle).Free();
    }

    internal static unsafe void DestructPlotReactorBase(ZcPlPlotReactor* reactor) { }

    internal static unsafe int zcutRelRb(resbuf* rb) { EvnoTec.ZaldeLix.Runtime.Marshaler.FreeResbuf((IntPtr)rb); return 5100; }
}
