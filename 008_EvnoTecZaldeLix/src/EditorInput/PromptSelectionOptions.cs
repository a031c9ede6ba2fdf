/*
 * Settings for a selection prompt: which selection modes apply, the keywords offered, the add and
 * remove messages, and handlers for keyword and unknown text input. Managed callers set these
 * through the properties; the native constructor instead reads them from a mode string and a
 * keyword string. Each of the two input events accepts at most one handler at a time. Keywords may
 * come from the Keywords collection or from SetKeywords, which replaces that collection.
 */
using System;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput {
	public sealed partial class PromptSelectionOptions {
		// Fields
		private bool mbAllowDuplic;
		private bool mbAllowSubSel;
		private bool mbAllInAperture;
		private bool mbForceSubSel;
		private SelectionTextInputEventHandler mSelTxtInputEvent;
		private KeywordCollection mKeywordCol;
		private string mMessgeAdd;
		private string mMessageRemove;
		private bool mbPreOptDetails;
		private bool mbRejObjFromNonCurSpace;
		private bool mbRjctObjOnLckedLayers;
		private bool mbRjctPspViewport;
		private bool mbSnglOnly;
		private bool mbSnglPickSpc;
		private SelectionTextInputEventHandler mUnknownSelTxtInputEvent;

		public event SelectionTextInputEventHandler KeywordInput {
			// A second handler cannot be attached while one is present; it throws
			// InvalidOperationException until the current one is removed.
			add {
				if (this.mSelTxtInputEvent != null) {
					throw new InvalidOperationException();
				}
				this.mSelTxtInputEvent = (SelectionTextInputEventHandler) Delegate.Combine(this.mSelTxtInputEvent, value);
			}
			remove {
				this.mSelTxtInputEvent = (SelectionTextInputEventHandler) Delegate.Remove(this.mSelTxtInputEvent, value);
			}
		}

		public event SelectionTextInputEventHandler UnknownInput {
			// Same single-handler rule as KeywordInput: adding while a handler is attached throws.
			add {
				if (this.mUnknownSelTxtInputEvent != null) {
					throw new InvalidOperationException();
				}
				this.mUnknownSelTxtInputEvent = (SelectionTextInputEventHandler) Delegate.Combine(this.mUnknownSelTxtInputEvent, value);
			}
			remove {
				this.mUnknownSelTxtInputEvent = (SelectionTextInputEventHandler) Delegate.Remove(this.mUnknownSelTxtInputEvent, value);
			}
		}

		unsafe internal PromptSelectionOptions(char* pchr, int flags, char* pchrKeyWord, char* pchrSSet) {
			// A native keyword string produces a frozen collection, so Keywords.Add on such
			// options throws.
			if ((pchrKeyWord != null)) {
				this.mKeywordCol = new KeywordCollection(pchrKeyWord);
			}
			// A null pointer yields an empty string here, which sets none of the flags below.
			string selSetStr = new string(pchrSSet);
			// Each ":X" code is looked for anywhere in the string and sets its flag independently;
			// ":S:D", for example, sets SingleOnly and AllowDuplicates and leaves every other flag
			// false.
			if ((selSetStr.IndexOf(":D") >= 0)) {
				this.mbAllowDuplic = true;
			}
			if ((selSetStr.IndexOf(":A") >= 0)) {
				this.mbSnglPickSpc = true;
			}
			if ((selSetStr.IndexOf(":E") >= 0)) {
				this.mbAllInAperture = true;
			}
			if ((selSetStr.IndexOf(":N") >= 0)) {
				this.mbPreOptDetails = true;
			}
			if ((selSetStr.IndexOf(":S") >= 0)) {
				this.mbSnglOnly = true;
			}
			if ((selSetStr.IndexOf(":U") >= 0)) {
				this.mbAllowSubSel = true;
			}
			if ((selSetStr.IndexOf(":V") >= 0)) {
				this.mbForceSubSel = true;
			}
			if ((selSetStr.IndexOf(":L") >= 0)) {
				this.mbRjctObjOnLckedLayers = true;
			}
			if ((selSetStr.IndexOf(":C") >= 0)) {
				this.mbRejObjFromNonCurSpace = true;
			}
			if ((selSetStr.IndexOf(":P") >= 0)) {
				this.mbRjctPspViewport = true;
			}
		}

		public PromptSelectionOptions() {
		}

		internal static string NormalizeMessage(string strMsg) {
			// Null stays null; any other text gets ": " appended after
			// PromptOptions.TrimTrailingCharacters has processed it.
			return ((strMsg == null) ? null : (PromptOptions.TrimTrailingCharacters(strMsg) + ": "));
		}

		public void SetKeywords(string keywords, string globalKeywords) {
			// Keywords are parsed the same way as for other prompts, but any leftover prompt text
			// is rejected with ArgumentException because selection options carry no prompt of
			// their own.
			PromptTextParser ptp = new PromptTextParser();
			ptp.Parse(keywords, globalKeywords);
			if ((ptp.Prompt.Length > 0)) {
				throw new ArgumentException("Cannot set a prompt in PromptSelectionOptions");
			}
			// This replaces the whole collection, so keywords added earlier through Keywords are
			// dropped.
			this.mKeywordCol = ptp.Keywords;
		}

		// Properties
		public bool AllowDuplicates {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbAllowDuplic;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbAllowDuplic = value;
			}
		}

		public bool AllowSubSelections {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbAllowSubSel;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbAllowSubSel = value;
			}
		}

		public bool ForceSubSelections {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbForceSubSel;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbForceSubSel = value;
			}
		}

		public KeywordCollection Keywords {
			get {
				// Created empty on first read, so the getter never returns null.
				if ((this.mKeywordCol == null)) {
					this.mKeywordCol = new KeywordCollection();
				}
				return this.mKeywordCol;
			}
		}

		public string MessageForAdding {
			get {
				return this.mMessgeAdd;
			}
			set {
				this.mMessgeAdd = value;
			}
		}

		public string MessageForRemoval {
			get {
				return this.mMessageRemove;
			}
			set {
				this.mMessageRemove = value;
			}
		}

		public bool PrepareOptionalDetails {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbPreOptDetails;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbPreOptDetails = value;
			}
		}

		public bool RejectObjectsFromNonCurrentSpace {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbRejObjFromNonCurSpace;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbRejObjFromNonCurSpace = value;
			}
		}

		public bool RejectObjectsOnLockedLayers {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbRjctObjOnLckedLayers;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbRjctObjOnLckedLayers = value;
			}
		}

		public bool RejectPaperspaceViewport {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbRjctPspViewport;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbRjctPspViewport = value;
			}
		}

		public bool SelectEverythingInAperture {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbAllInAperture;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbAllInAperture = value;
			}
		}

		public bool SingleOnly {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbSnglOnly;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbSnglOnly = value;
			}
		}

		public bool SinglePickInSpace {
			[return: MarshalAs(UnmanagedType.U1)]
			get {
				return this.mbSnglPickSpc;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set {
				this.mbSnglPickSpc = value;
			}
		}
	}
}
