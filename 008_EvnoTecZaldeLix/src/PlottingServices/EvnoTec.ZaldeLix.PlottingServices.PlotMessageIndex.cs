/*
 * Indexes of plot progress messages, from DialogTitle at 0 to CancelJobButtonMessage at 9.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum PlotMessageIndex
    {
        DialogTitle,
        SheetName,
        SheetNameToolTip,
        Status,
        SheetProgressCaption,
        SheetSetProgressCaption,
        MessageCanceling,
        MessageCancelingCurrent,
        CancelSheetButtonMessage,
        CancelJobButtonMessage,
        /// <summary>
        /// MessageCount is 10, one past the last real index, and serves as the count of messages.
        /// Adding a message means raising it to keep the two aligned.
        /// </summary>
        MessageCount = 10
	}
}
