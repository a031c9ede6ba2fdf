/*
 * Signature for handlers called while dragging is in progress.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void DraggingEventHandler(object sender, DraggingEventArgs e);
}
