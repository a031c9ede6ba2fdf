/*
 * Signature for handlers given double-value prompt options.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptDoubleOptionsEventHandler(object sender, PromptDoubleOptionsEventArgs e);
}
