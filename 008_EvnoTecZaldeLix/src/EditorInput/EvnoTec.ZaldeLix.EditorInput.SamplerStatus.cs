/*
 * Result a drag sampler returns; OK is 0, the default, then NoChange and Cancel.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public enum SamplerStatus
    {
        OK,
        NoChange,
        Cancel
    }
}
