/*
 * Bit flags that adjust selection behaviour, combinable with |. Normal is 0, meaning no flag is
 * set, and each other member is a distinct power of two from 1 to 512. For example, PickPoints |
 * SinglePick is 17.
 */
using System;
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    [Flags]
    public enum SelectionFlags
    {
        Normal = 0,
        PickPoints = 1,
        Duplicates = 2,
        NestedEntities = 4,
        SubEntities = 8,
        SinglePick = 16,
        PickfirstSet = 32,
        PreviousSet = 64,
        SubSelection = 128,
        Undo = 256,
        FailedPickAuto = 512
	}
}
