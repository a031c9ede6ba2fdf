/*
 * Signature for handlers told that objects were added to a selection.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
	public delegate void SelectionAddedEventHandler(object sender, SelectionAddedEventArgs e);
}
