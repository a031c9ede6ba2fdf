/*
 * Event arguments exposing a PromptNestedEntityResult, set once through the internal constructor
 * and read back through Result.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{

    public sealed class PromptNestedEntityResultEventArgs : System.EventArgs
    {
        private PromptNestedEntityResult mNesteEntRet;

        /// <summary>
        /// Stores the result reference as given, with no copy.
        /// </summary>
        internal PromptNestedEntityResultEventArgs(PromptNestedEntityResult nesteEntRet)
        {
            mNesteEntRet = nesteEntRet;
        }
        //------------------------------------------------------
        public PromptNestedEntityResult Result
        {
            get
            {
                return mNesteEntRet;
            }
        }
    }    
}
