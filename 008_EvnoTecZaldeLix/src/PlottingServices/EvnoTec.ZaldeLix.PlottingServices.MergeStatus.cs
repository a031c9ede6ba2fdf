/*
 * Bit flags naming which plot settings changed in a merge. NoChanges is 0. The other members use
 * every power of two from 1 to 4194304 exactly once, so each changed setting is one bit.
 */
using System;
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    [Flags]
	public enum MergeStatus
    {
        NoChanges = 0,
        PlotConfigurationName = 1,
        CanonicalMediaName = 8,
        PlotOrigin = 16,
        PlotPaperUnits = 32,
        PlotViewportBorders = 64,
        PlotPlotStyles = 128,
        ShowPlotStyles = 256,
        PlotRotation = 512,
        PlotCentered = 1024,
        PlotHidden = 2048,
        ShadePlot = 4096,
        ShadePlotResLevel = 8192,
        ShadePlotCustomDpi = 16384,
        PlotType = 32768,
        PlotWindowArea = 65536,
        PlotViewName = 131072,
        CurrentStyleSheet = 524288,
        ScaleLineWeights = 1048576,
        PrintLineWeights = 2097152,
        DrawViewportsFirst = 4194304,
        /// <summary>
        /// PlotPaperMargins (2), PlotPaperSize (4), and Scale (262144) are listed last but fill the
        /// gaps left in the sequence above. For example, PlotPaperSize | Scale is 262148.
        /// </summary>
        PlotPaperMargins = 2,
        PlotPaperSize = 4,
        Scale = 262144
    }
}
