/*
 * An ordered, ICollection-shaped list of prompt keywords, each with a global, local and display
 * name plus Visible and Enabled flags. A collection is either built empty by callers and filled
 * through Add, or parsed from a native string of the form "locals _ globals", in which case it is
 * frozen read-only. GetInterop writes enabled keywords back into that same form, and
 * GetDisplayString builds the bracketed choice list shown to users. Default names one enabled
 * keyword by global name, and Clear resets it.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace EvnoTec.ZaldeLix.EditorInput {
    public sealed class KeywordCollection : ICollection {
        // Fields
        private Keyword mDefKeyWord;
        private ArrayList mArrayList;

        // Methods
        public KeywordCollection() {
            this.mArrayList = new ArrayList();
        }

        /// <summary>
        /// Parses "local names _ global names": for "Yes No _ Y N" the two halves split on
        /// whitespace into [Yes, No] and [Y, N], giving keywords with global Y, local and display
        /// Yes, then global N, local and display No. A null pointer leaves an empty, writable
        /// collection.
        /// </summary>
        unsafe internal KeywordCollection(char* strInterop) {
        	this.mArrayList = new ArrayList();
        	if (strInterop != null) {
        		string str;
        		int num;
        		char[] chArray = new char[] {'_'};
        		string[] parts = new string(strInterop).Split(chArray);
        		Regex regex = new Regex(@"\s+");
        		string[] strArray = regex.Split(parts[0].Trim());
        		int num2 = 0;
        		// With no underscore, each word serves as global, local and display name at once.
        		if (parts.Length < 2) {
        			if (0 < strArray.Length) {
        				do {
        					str = strArray[num2];
        					this.Add(str, str, str);
        					num2++;
        				}
        				while (num2 < strArray.Length);
        			}
        		}
        		else {
        			// Globals pair with locals by position; locals beyond the last global reuse
        			// their own text for all three names, and extra globals are ignored.
        			string[] strArray2 = regex.Split(parts[1].Trim());
        			if (0 < strArray.Length) {
        				do {
        					if (num2 < strArray2.Length) {
        						str = strArray2[num2];
        						this.Add(str, strArray[num2], strArray[num2]);
        					}
        					else {
        						str = strArray[num2];
        						this.Add(str, str, str);
        					}
        					num2++;
        				}
        				while (num2 < strArray.Length);
        			}
        		}
        		// Every parsed keyword is marked read-only and the list is then wrapped, so later
        		// Add or Clear calls on this collection fail instead of changing it.
        		num = 0;
        		if (0 < this.Count) {
        			do {
        				this[num].IsReadOnly = true;
        				num++;
        			}
        			while (num < this.Count);
        		}
        		this.mArrayList = ArrayList.ReadOnly(this.mArrayList);
        	}
        }

        internal Keyword GetDefKeyword() {
            return this.mDefKeyWord;
        }

        /// <summary>
        /// Rebuilds the constructor's input format from enabled keywords only: Yes/Y and No/N give
        /// "Yes No " then "_ " then "Y N", that is "Yes No _ Y N"; an empty collection gives null.
        /// </summary>
        internal string GetInterop() {
            if (this.Count == 0) {
                return null;
            }
            StringBuilder builder = new StringBuilder();
            int num = 0;
            if (0 < this.Count) {
                do {
                    Keyword keyword = (Keyword) this.mArrayList[num];
                    if (keyword.Enabled) {
                        builder.Append(keyword.LocalName);
                        builder.Append(" ");
                    }
                    num++;
                }
                while (num < this.Count);
            }
            builder.Append("_ ");
            num = 0;
            if (0 < this.Count) {
                do {
                    Keyword keyword2 = (Keyword) this.mArrayList[num];
                    if (keyword2.Enabled) {
                        builder.Append(keyword2.GlobalName);
                    }
                    // The separator depends on position, not on Enabled, so a disabled keyword
                    // still adds a space between globals.
                    if (num < (this.Count - 1)) {
                        builder.Append(" ");
                    }
                    num++;
                }
                while (num < this.Count);
            }
            return builder.ToString();
        }

        /// <summary>
        /// Copies every keyword into the array, the first one at index.
        /// </summary>
        public void CopyTo(Keyword[] arr, int index) {
            int num = 0;
            if (0 < this.Count) {
                do {
                    Keyword keyword = (Keyword) this.mArrayList[num];
                    // The target must hold Count slots from index onward, otherwise the array
                    // write throws.
                    arr[num + index] = keyword;
                    num++;
                }
                while (num < this.Count);
            }
        }

        public void CopyTo(Array array, int index) {
            int num = 0;
            if (0 < this.Count) {
                do {
                    // SetValue throws if the array's element type cannot hold a Keyword.
                    array.SetValue(this[num], num + index);
                    num++;
                }
                while (num < this.Count);
            }
        }

        public void Add(string globalName, string localName, string displayName, [MarshalAs(UnmanagedType.U1)] bool visible, [MarshalAs(UnmanagedType.U1)] bool enabled) {
            // The keyword is built with this collection as its owner before its names and flags
            // are set.
            Keyword keyword = new Keyword(this);
            keyword.GlobalName = globalName;
            keyword.LocalName = localName;
            keyword.DisplayName = displayName;
            keyword.Visible = visible;
            keyword.Enabled = enabled;
            this.mArrayList.Add(keyword);
        }

        public void Add(string globalName, string localName, string displayName) {
            // These shorter overloads always add a visible, enabled keyword, with the display name
            // copied from the local name and the local name from the global name as needed.
            this.Add(globalName, localName, displayName, true, true);
        }

        public void Add(string globalName, string localName) {
            this.Add(globalName, localName, localName, true, true);
        }

        public void Add(string globalName) {
            this.Add(globalName, globalName, globalName, true, true);
        }

        public void Clear() {
            // The default is dropped along with the keywords, since it must refer to a keyword in
            // the list.
            this.mDefKeyWord = null;
            this.mArrayList.Clear();
        }

        /// <summary>
        /// Builds "[A/B/C]" from keywords that are visible, enabled and not globally named "dummy",
        /// then adds " &lt;Default&gt;" unless showNoDefault is set; it returns null when the
        /// collection is empty or none qualify. For example Yes and No(N) with default No(N) give
        /// "[Yes/No(N)] &lt;No&gt;".
        /// </summary>
        public string GetDisplayString([MarshalAs(UnmanagedType.U1)] bool showNoDefault) {
        	string str;
        	if (this.Count != 0) {
        		int num2;
        		StringBuilder builder = new StringBuilder();
        		builder.Append("[");
        		bool flag = false;
        		int num = 0;
        		if (0 < this.Count) {
        			do {
        				Keyword keyword = (Keyword) this.mArrayList[num];
        				if (((keyword.Visible && keyword.Enabled) && (string.CompareOrdinal(keyword.GlobalName, "dummy") != 0))) {
        					flag = true;
        					builder.Append(keyword.DisplayName);
        					// A slash is written only if some later keyword also qualifies, so
        					// hidden or disabled trailing entries never leave a dangling "/".
        					if (((num + 1) < this.Count)) {
        						for (num2 = num + 1; num2 < this.Count; num2++) {
        							Keyword keyword2 = (Keyword) this.mArrayList[num2];
        							if (((keyword2.Visible && keyword2.Enabled) && (string.CompareOrdinal(keyword2.GlobalName, "dummy") != 0))) {
        								builder.Append("/");
        								break;
        							}
        						}
        					}
        				}
        				num++;
        			}
        			while (num < this.Count);
        			if (flag) {
        				builder.Append("]");
        				if (((!showNoDefault && (this.mDefKeyWord != null)))) {
        					// The default's display text is cut before its first "(" and is shown
        					// even when that keyword is not visible.
        					string str2 = this.mDefKeyWord.DisplayName;
        					if (str2.Contains("(")) {
        						int index = str2.IndexOf("(");
        						str2 = str2.Substring(0, index);
        					}
        					builder.Append(" <");
        					builder.Append(str2);
        					builder.Append(">");
        				}
        				str = builder.ToString();
        				return str;
        			}
        		}
        	}
        	return null;
        }

        public IEnumerator GetEnumerator() {
            return this.mArrayList.GetEnumerator();
        }

        // Properties
        public bool IsSynchronized {
        	[return: MarshalAs(UnmanagedType.U1)]
        	get {
                return false;
            }
        }

        public object SyncRoot {
            get {
                return null;
            }
        }

        public int Count {
            get {
                return this.mArrayList.Count;
            }
        }

        public string Default {
        	get {
				return  (mDefKeyWord == null ? null : mDefKeyWord.GlobalName);
			}
        	set {
				// Picks the first enabled keyword whose global name matches exactly (ordinal); a
				// disabled or unknown name throws ArgumentException and leaves the previous
				// default in place.
				int num = 0;
				while (num < this.mArrayList.Count) {
					Keyword keyword = (Keyword) this.mArrayList[num];
					if ((keyword.Enabled && string.CompareOrdinal(keyword.GlobalName, value) == 0)) {
						this.mDefKeyWord = keyword;
						return;
					}
					num++;
				}
				throw new ArgumentException();
        	}
        }

        public bool IsReadOnly {
        	[return: MarshalAs(UnmanagedType.U1)]
        	get {
                // True only for a collection parsed from native text, whose list was wrapped
                // read-only.
                return this.mArrayList.IsReadOnly;
            }
        }

        public Keyword this[int index] {
            get {
                return (Keyword) this.mArrayList[index];
            }
        }
    }
}
