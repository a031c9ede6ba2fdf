/*
 * Signature for handlers given the result of a point prompt.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptPointResultEventHandler(object sender, PromptPointResultEventArgs e);
}
