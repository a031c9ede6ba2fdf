/*
 * Signature for handlers told that objects were removed from a selection.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
	public delegate void SelectionRemovedEventHandler(object sender, SelectionRemovedEventArgs e);
}
