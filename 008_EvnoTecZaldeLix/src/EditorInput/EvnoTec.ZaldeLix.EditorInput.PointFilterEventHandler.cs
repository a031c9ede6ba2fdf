/*
 * Signature for handlers that filter input points, receiving PointFilterEventArgs.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PointFilterEventHandler(object sender, PointFilterEventArgs e);
}
