/*
 * Declares opaque native-class shells, each with static pointer helpers that forward their
 * arguments unchanged to a matching Module1 function. None declares fields, and callers pass raw
 * pointers, so the memory must be native or pinned.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualC;

/// <summary>
/// With no declared fields, Size = 12 still makes sizeof and pointer steps on AcDMMWideString 12
/// bytes.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 12)]
[DebugInfoInPDB]
[MiscellaneousBits(64)]
[NativeCppClass]
internal struct AcDMMWideString {
    [SpecialName]
    public static unsafe void CopyWideString(AcDMMWideString* target, AcDMMWideString* source) {
        // Both pointers pass through unchecked, so each must address a valid instance.
        Module1.CopyDMMWideString(target, source);
    }

    [SpecialName]
    public static unsafe void DestroyWideString(AcDMMWideString* target) {
        Module1.DestroyDMMWideString(target);
    }
}




namespace std {
    [NativeCppClass]
    [MiscellaneousBits(64)]
    [DebugInfoInPDB]
    internal struct ChunkHandle {
        [SpecialName]
        public static unsafe void AssignChunk(ChunkHandle* target, ChunkHandle* source) {
            // Argument order matches CopyWideString, with the destination first and the source
            // second.
            Module1.AssignChunkHandle(target, source);
        }
    }
}




namespace std {
    [MiscellaneousBits(64)]
    [DebugInfoInPDB]
    [NativeCppClass]
    internal struct NodeRef {
        [SpecialName]
        public static unsafe void AssignNode(NodeRef* target, NodeRef* source) {
            Module1.AssignNodeRef(target, source);
        }
    }
}




namespace std {
    [DebugInfoInPDB]
    [NativeCppClass]
    [MiscellaneousBits(64)]
    internal struct ValueRef {
        [SpecialName]
        public static unsafe void AssignValue(ValueRef* target, ValueRef* source) {
            Module1.AssignValueRef(target, source);
        }
    }
}




namespace std {
    [NativeCppClass]
    [MiscellaneousBits(64)]
    [DebugInfoInPDB]
    internal struct SlotRef {
        [SpecialName]
        public static unsafe void AssignSlot(SlotRef* target, SlotRef* source) {
            Module1.AssignSlotRef(target, source);
        }
    }
}




namespace std {
    [DebugInfoInPDB]
    [MiscellaneousBits(64)]
    [NativeCppClass]
    internal struct KeyRef {
        [SpecialName]
        public static unsafe void AssignKey(KeyRef* target, KeyRef* source) {
            // This uses the same forwarding pattern as the other Assign helpers; only the Module1
            // entry differs.
            Module1.AssignKeyRef(target, source);
        }
    }
}
