/*
 * Signature for handlers that see a window message before it is translated.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void PreTranslateMessageEventHandler(object sender, PreTranslateMessageEventArgs e);
}
