/*
 * Event arguments exposing a PromptEntityResult, set once by the internal constructor and read
 * back through Result.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{

    public sealed class PromptEntityResultEventArgs : System.EventArgs
    {

        PromptEntityResult mEntRet;
        internal PromptEntityResultEventArgs(PromptEntityResult entRet)
        {
            mEntRet = entRet;
        }
        public PromptEntityResult Result
        {
            get
            {
                return mEntRet;
            }
        }
    }
}
