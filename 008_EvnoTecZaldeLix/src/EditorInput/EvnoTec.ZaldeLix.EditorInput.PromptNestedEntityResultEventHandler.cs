/*
 * Signature for handlers given the result of a nested-entity prompt.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptNestedEntityResultEventHandler(object sender, PromptNestedEntityResultEventArgs e);
}
