/*
 * Bit flags reporting whether a custom paper size can be made. Possible is 0, meaning no problem
 * bit is set. Each other member is a single power of two, so several issues can be reported at
 * once.
 */
using System;
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    [Flags]
    public enum CustomSizeResults
    {
        Possible = 0,
        /// <summary>
        /// MustCreatePC3 (1) and RotationRequired (2) are listed out of numeric order. The
        /// remaining bits run from 4 to 8192 without gaps.
        /// </summary>
        RotationRequired = 2,
        MustCreatePC3 = 1,
        PC3DirReadOnly = 4,
        PmpDirReadOnly = 8,
        PmpDirMissing = 16,
        UnknownErrPmpDir = 32,
        PC3FileReadOnly = 64,
        SizeTooBig = 128,
        Exception = 256,
        UnknownErrPC3File = 512,
        UnknownErrPmpFile = 1024,
        PmpFileReadOnly = 2048,
        WidthAndHeightMustBePositive = 4096,
        DeviceLoadFailed = 8192
    }
}
