/*
 * Bit mask of object snap modes, so several modes can be combined. Values 1 to 2048 are single
 * snap kinds: for example, End | Middle is 3. The modifier bits from 0x10000 upward are separate,
 * and bits 0x1000 to 0x8000 are unassigned.
 */
using System;
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    [Flags]
    public enum ObjectSnapMasks
    {
        End = 1,
        Middle = 2,
        Center = 4,
        Node = 8,
        Quadrant = 16,
        Intersection = 32,
        Insertion = 64,
        Perpendicular = 128,
        Tangent = 256,
        Near = 512,
        Quick = 1024,
        ApparentIntersection = 2048,
        /// <summary>
        /// The modifier bits are listed out of numeric order: Immediate, AllowTangent, and
        /// DisablePerpendicular take 0x10000 to 0x40000, and these two take 0x80000 and 0x100000.
        /// </summary>
        RelativeCartesian = 0x80000,
        RelativePolar = 0x100000,
        Immediate = 0x10000,
        AllowTangent = 0x20000,
        DisablePerpendicular = 0x40000,
        /// <summary>
        /// NoneOverride is the highest bit, 0x200000.
        /// </summary>
        NoneOverride = 0x200000
    }
}
