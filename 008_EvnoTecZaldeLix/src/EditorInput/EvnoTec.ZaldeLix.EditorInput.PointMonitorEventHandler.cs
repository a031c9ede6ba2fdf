/*
 * Signature for handlers that monitor the point under the cursor.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PointMonitorEventHandler(object sender, PointMonitorEventArgs e);
}
