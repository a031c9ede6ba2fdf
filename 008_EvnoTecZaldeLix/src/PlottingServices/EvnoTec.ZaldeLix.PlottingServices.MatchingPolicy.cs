/*
 * Matching policy values that start at 1. A zero default therefore names no member;
 * MatchEnabledTemporaryCustom is 4.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum MatchingPolicy
    {
        MatchDisabled = 1,
        MatchEnabled,
        MatchEnabledCustom,
        MatchEnabledTemporaryCustom
    }
}
