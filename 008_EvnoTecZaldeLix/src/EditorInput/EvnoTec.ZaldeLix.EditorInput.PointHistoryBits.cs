/*
 * Flags describing how an input point was obtained. Some members are composite masks meant for
 * testing a group at once.
 */
using System;
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    [Flags]
    public enum PointHistoryBits
    {
        /// <summary>
        /// NotInteractive is 0x100000, the highest bit.
        /// </summary>
        NotInteractive = 1048576,
        FromKeyboard = 0x80000,
        /// <summary>
        /// CoordinatePending is 0x70000, exactly XPending | YPending | ZPending. Test (bits &amp;
        /// CoordinatePending) != 0 to detect any pending axis.
        /// </summary>
        CoordinatePending = 458752,
        ZPending = 0x40000,
        YPending = 0x20000,
        XPending = 0x10000,
        /// <summary>
        /// PickMask is 0xE000, covering PickAborted, UsedObjectSnapBox, and UsedPickBox.
        /// </summary>
        PickMask = 57344,
        PickAborted = 0x8000,
        UsedObjectSnapBox = 16384,
        UsedPickBox = 8192,
        ForcedPick = 4096,
        AppFiltered = 2048,
        Aligned = 1024,
        /// <summary>
        /// No member takes 512, so that bit is unused between PolarAngle and AppFiltered.
        /// </summary>
        PolarAngle = 256,
        ObjectSnapped = 128,
        CyclingPoint = 64,
        Ortho = 32,
        CartSnapped = 16,
        Gripped = 8,
        LastPoint = 4,
        NotDigitizer = 2,
        /// <summary>
        /// DidNotPick is 0, so HasFlag(DidNotPick) is true for every value. Compare with == to test
        /// for it.
        /// </summary>
        DidNotPick = 0,
        Tablet = 1
    }
}
