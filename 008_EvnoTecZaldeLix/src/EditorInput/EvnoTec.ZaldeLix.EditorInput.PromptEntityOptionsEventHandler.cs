/*
 * Signature for handlers given entity prompt options.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptEntityOptionsEventHandler(object sender, PromptEntityOptionsEventArgs e);
}
