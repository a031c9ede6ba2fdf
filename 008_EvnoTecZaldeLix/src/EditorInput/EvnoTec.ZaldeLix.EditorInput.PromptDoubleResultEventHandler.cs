/*
 * Signature for handlers given the result of a double-value prompt.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptDoubleResultEventHandler(object sender, PromptDoubleResultEventArgs e);
}
