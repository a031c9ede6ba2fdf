/*
 * Signature for handlers given text typed during selection.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
	public delegate void SelectionTextInputEventHandler(object sender, SelectionTextInputEventArgs e);
}
