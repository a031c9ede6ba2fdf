/*
 * Preview engine flags, combinable: Plot, NextSheet, and PreviousSheet are 1, 2, and 4.
 */
using System;
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    [Flags]
	public enum PreviewEngineFlags
    {
        Plot = 1,
        NextSheet = 2,
        PreviousSheet = 4
    }
}
