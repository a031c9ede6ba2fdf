/*
 * Signature for handlers given string prompt options.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptStringOptionsEventHandler(object sender, PromptStringOptionsEventArgs e);
}
