using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    /// <summary>
    /// Splits a prompt text such as "Enter option [Yes/No] &lt;Yes&gt;: " into its message and its
    /// keywords. Each bracketed name is a keyword's display and local name; its global name is the
    /// word at the same position in the global list (the local name when the list is shorter). A
    /// name in angle brackets after the list becomes the default keyword. Without brackets the
    /// whole text is the message and the global list gives the keywords.
    /// </summary>
    internal sealed class PromptTextParser
    {
        public string Prompt { get; private set; }
        public KeywordCollection Keywords { get; private set; }

        public void Parse(string messageAndKeywords, string globalKeywords)
        {
            if (messageAndKeywords == null)
                throw new ArgumentNullException(nameof(messageAndKeywords));
            string[] globals = (globalKeywords ?? "").Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            this.Keywords = new KeywordCollection();
            int open = messageAndKeywords.IndexOf('[');
            int close = open < 0 ? -1 : messageAndKeywords.IndexOf(']', open);
            if (close < 0)
            {
                this.Prompt = messageAndKeywords;
                foreach (string global in globals)
                    this.Keywords.Add(global);
                return;
            }
            this.Prompt = messageAndKeywords.Substring(0, open);
            string[] names = messageAndKeywords.Substring(open + 1, close - open - 1).Split('/');
            for (int i = 0; i < names.Length; i++)
            {
                string local = names[i].Trim();
                if (local.Length > 0)
                    this.Keywords.Add(i < globals.Length ? globals[i] : local, local, local);
            }
            string rest = messageAndKeywords.Substring(close + 1);
            int lt = rest.IndexOf('<');
            int gt = lt < 0 ? -1 : rest.IndexOf('>', lt);
            if (gt < 0)
                return;
            string def = rest.Substring(lt + 1, gt - lt - 1).Trim();
            foreach (Keyword keyword in this.Keywords)
                if (string.Equals(keyword.LocalName, def, StringComparison.OrdinalIgnoreCase))
                {
                    this.Keywords.Default = keyword.GlobalName;
                    return;
                }
        }
    }
}
