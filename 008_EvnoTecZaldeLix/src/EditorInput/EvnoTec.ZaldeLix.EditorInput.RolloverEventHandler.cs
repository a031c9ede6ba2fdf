/*
 * Signature for handlers of rollover events with RolloverEventArgs.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
	public delegate void RolloverEventHandler(object sender, RolloverEventArgs e);
}
