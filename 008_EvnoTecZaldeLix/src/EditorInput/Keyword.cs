/*
 * Keyword entry owned by a KeywordCollection, holding display, global and local names plus enabled
 * and visible flags. Every setter throws InvalidOperationException once the keyword is read-only,
 * and Enabled also refuses to turn off the collection's default keyword.
 */
using System;
using EvnoTec.ZaldeLix.DatabaseServices;


namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class Keyword
    {
        KeywordCollection mCollection;
        String mDispName;
        Boolean mbEnabled;
        String mGlbName;
        String mLocName;
        Boolean mbIsReadonly;
        Boolean mbIsVisible;

        /// <summary>
        /// Only this assembly can create a keyword; the parent collection is kept so Enabled can
        /// check which keyword is the default.
        /// </summary>
        internal Keyword(KeywordCollection parentCollection)
        {
            mCollection = parentCollection;
        }
        void throwErrorIfReadOnly()
        {
            if (mbIsReadonly)
                throw new InvalidOperationException();
        } 

        public String DisplayName
        {
            get
            {
                return mDispName;
            }
            set
            {
                if (mbIsReadonly)
                    throw new InvalidOperationException();
                mDispName = value;
            }
        }

        public Boolean Enabled
        {
            get
            {
                return mbEnabled;
            }
            set
            {
                if (mbIsReadonly)
                    throw new InvalidOperationException();
                // The default keyword must stay enabled: setting false on it throws, while setting
                // true succeeds whenever the keyword is not read-only.
                if (!value && this == mCollection.GetDefKeyword())
                    throw new InvalidOperationException();
                mbEnabled = value;
            }
        }

        public String GlobalName
        {
            get
            {
                return mGlbName;
            }
            set
            {
                if (mbIsReadonly)
                    throw new InvalidOperationException();
                mGlbName = value;
            }
        }

        public Boolean IsReadOnly
        {
            get
            {
                return mbIsReadonly;
            }
            // Internal setter, so code outside the assembly can only read this flag.
            internal set
            {
                mbIsReadonly = true;
            }
        }

        public String LocalName
        {
            get
            {
                return mLocName;
            }
            set
            {
                if (mbIsReadonly)
                    throw new InvalidOperationException();
                mLocName = value;
            }
        }

        public Boolean Visible
        {
            get
            {
                return mbIsVisible;
            }
            set
            {
                if (mbIsReadonly)
                    throw new InvalidOperationException();
                mbIsVisible = value;
            }
        }
    }
}
