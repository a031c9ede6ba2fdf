/*
 * Signature for handlers called once dragging has ended.
 */
using EvnoTec.ZaldeLix.EditorInput;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void DraggingEndedEventHandler(object sender, DraggingEndedEventArgs e);
}
