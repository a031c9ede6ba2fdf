/*
 * Signature for handlers given integer prompt options.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptIntegerOptionsEventHandler(object sender, PromptIntegerOptionsEventArgs e);
}
