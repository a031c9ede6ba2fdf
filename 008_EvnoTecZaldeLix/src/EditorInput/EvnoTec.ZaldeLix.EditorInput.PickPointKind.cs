/*
 * Kind of line a picked point defines: InfiniteLine is 0, Ray is 1, and LineSegment is 2.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public enum PickPointKind
    {
        InfiniteLine,
        Ray,
        LineSegment
    }
}
