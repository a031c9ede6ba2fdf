/*
 * Signature for handlers given the result of a selection prompt.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptSelectionResultEventHandler(object sender, PromptSelectionResultEventArgs e);
}
