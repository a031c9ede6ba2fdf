/*
 * How an object was selected. Unavailable is -1, and the real methods run from NonGraphical at 0
 * up to SubEntity at 5.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public enum SelectionMethod
    {
        Unavailable = -1,
        NonGraphical,
        PickPoint,
        Window,
        Crossing,
        Fence,
        SubEntity
    }
}
