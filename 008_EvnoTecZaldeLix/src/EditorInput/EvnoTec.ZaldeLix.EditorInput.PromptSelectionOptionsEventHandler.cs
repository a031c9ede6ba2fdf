/*
 * Signature for handlers given selection prompt options.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptSelectionOptionsEventHandler(object sender, PromptSelectionOptionsEventArgs e);
}
