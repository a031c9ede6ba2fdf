/*
 * Signature for handlers called as a selection prompt ends.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptForSelectionEndingEventHandler(object sender, PromptForSelectionEndingEventArgs e);
}
