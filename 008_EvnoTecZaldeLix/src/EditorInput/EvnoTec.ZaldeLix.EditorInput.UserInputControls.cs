/*
 * Bit flags that constrain what user input a prompt accepts. Each member is a distinct power of
 * two from 1 to 2048. No member is 0, so an empty mask has no name. For example,
 * NullResponseAccepted | NoZeroResponseAccepted is 34.
 */
using System;
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    [Flags]
    public enum UserInputControls
    {
        GovernedByOrthoMode = 1,
        NullResponseAccepted = 2,
        DoNotEchoCancelForCtrlC = 4,
        DoNotUpdateLastPoint = 8,
        NoDwgLimitsChecking = 16,
        /// <summary>
        /// The two response restrictions can be set together: 32 | 64 is 96.
        /// </summary>
        NoZeroResponseAccepted = 32,
        NoNegativeResponseAccepted = 64,
        Accept3dCoordinates = 128,
        AcceptMouseUpAsPoint = 256,
        AnyBlankTerminatesInput = 512,
        InitialBlankTerminatesInput = 1024,
        AcceptOtherInputString = 2048
	}
}
