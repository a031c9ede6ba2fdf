/*
 * Cursor choice while dragging; Normal is 0, which is also the enum's default value.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public enum DragCursor
    {
        Selection = 2,
        None = 1,
        Normal = 0
    }
}
