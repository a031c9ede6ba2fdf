/*
 * Signature for handlers given the result of an integer prompt.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptIntegerResultEventHandler(object sender, PromptIntegerResultEventArgs e);
}
