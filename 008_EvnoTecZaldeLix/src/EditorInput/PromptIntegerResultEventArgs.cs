/*
 * Event arguments exposing a PromptIntegerResult, set once by the internal constructor and read
 * through Result.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class PromptIntegerResultEventArgs : System.EventArgs
    {

        PromptIntegerResult mIntRet;
        internal PromptIntegerResultEventArgs(PromptIntegerResult intRet) {
            mIntRet = intRet;
        }
        public PromptIntegerResult Result {
            get {
                return mIntRet;
            }
        }
    }
}
