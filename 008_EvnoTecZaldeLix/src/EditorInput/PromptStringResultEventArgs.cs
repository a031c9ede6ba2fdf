/*
 * Event arguments for string prompt results, typed as the general PromptResult rather than a
 * string-specific result; set internally and read through Result.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{

    public sealed class PromptStringResultEventArgs : System.EventArgs
    {

        private PromptResult mPromptResult;
        internal PromptStringResultEventArgs(PromptResult promptResult)
        {
            mPromptResult = promptResult;
        }
        //------------------------------------------------------
        public PromptResult Result
        {
            get
            {
                return mPromptResult;
            }
        }
    }
}
