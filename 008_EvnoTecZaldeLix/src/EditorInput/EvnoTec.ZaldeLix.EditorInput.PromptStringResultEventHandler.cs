/*
 * Signature for handlers given the result of a string prompt.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
	public delegate void PromptStringResultEventHandler(object sender, PromptStringResultEventArgs e);
}
