/// <summary>
/// This helper keeps no state, and WriteLogFile has an empty body.
/// </summary>
internal class ExceptionLogHelp
{
    /// <param name="strLog">异常日志字符串。</param>
    /// <param name="iLen">异常日志字符串的长度。</param>
    public static void WriteLogFile(string strLog, int iLen)
    {
    }
}
