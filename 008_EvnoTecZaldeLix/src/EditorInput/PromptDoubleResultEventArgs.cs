/*
 * Event arguments exposing a PromptDoubleResult, set once through the internal constructor and
 * read back through Result.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class PromptDoubleResultEventArgs : System.EventArgs
    {
        PromptDoubleResult mDoubleRet;
        internal PromptDoubleResultEventArgs(PromptDoubleResult doubleRt) {
            mDoubleRet = doubleRt;
        }
        public PromptDoubleResult Result {
            get {
                return mDoubleRet;
            }
        }
    }

}
