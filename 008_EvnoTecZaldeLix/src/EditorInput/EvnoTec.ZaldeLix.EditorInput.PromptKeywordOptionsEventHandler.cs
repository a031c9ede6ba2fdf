/*
 * Signature for handlers given keyword prompt options.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptKeywordOptionsEventHandler(object sender, PromptKeywordOptionsEventArgs e);
}
