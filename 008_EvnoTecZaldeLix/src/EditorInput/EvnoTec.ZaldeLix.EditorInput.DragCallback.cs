/*
 * Drag sampler: it receives the current point, may rewrite the transform through the by-reference
 * Matrix3d, and returns a SamplerStatus.
 */
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    /// <summary>
    /// [In, Out] marshals xform in both directions, so the caller sees the callback's changes.
    /// </summary>
    public delegate SamplerStatus DragCallback(Point3d current, [In, Out] ref Matrix3d xform);
}
