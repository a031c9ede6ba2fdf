/*
 * Event arguments carrying a PromptKeywordOptions instance, passed to the internal constructor and
 * read back through Options.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class PromptKeywordOptionsEventArgs : System.EventArgs
    {
        private PromptKeywordOptions mKeywordOptions;
        internal PromptKeywordOptionsEventArgs(PromptKeywordOptions keywordOptions)
        {
            mKeywordOptions = keywordOptions;
        }

        public PromptKeywordOptions Options
        {
            get
            {
                return mKeywordOptions;
            }
        }
    }
}
