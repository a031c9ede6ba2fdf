using System.Windows.Forms;
using EvnoTec.ZaldeLix.Windows;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
	/// <summary>
	/// Represents a tab that is added to a tabbed dialog, with its control and the actions run on OK, Cancel and Help.
	/// </summary>
    public sealed class TabbedDialogExtension
    {
        /// <summary>
        /// Constructs an extension by passing in control, OnOk TabbedDialogAction, OnCancel TabbedDialogAction. Help TabbedDialogAction is optional.
        /// </summary>
        /// <param name="control">The control shown on the tab.</param>
        /// <param name="onOK">The action run on OK.</param>
        /// <param name="onCancel">The action run on Cancel.</param>
        /// <param name="onHelp">The action run on Help.</param>
		public TabbedDialogExtension(System.Windows.Forms.Control control, TabbedDialogAction onOK, TabbedDialogAction onCancel, TabbedDialogAction onHelp)
		{
			// All three actions are stored. onHelp may be null, and OnHelp then returns null.
			this.mCtrl = control;
			this.mCancle = onCancel;
			this.mOk = onOK;
			this.mHelp = onHelp;
		}

        /// <summary>
        /// Constructs an extension by passing in control, OnOk TabbedDialogAction, OnCancel TabbedDialogAction
        /// </summary>
        /// <param name="control">The control shown on the tab.</param>
        /// <param name="onOK">The action run on OK.</param>
        /// <param name="onCancel">The action run on Cancel.</param>
		public TabbedDialogExtension(System.Windows.Forms.Control control, TabbedDialogAction onOK, TabbedDialogAction onCancel)
		{
			// No Help action is set, so OnHelp returns null.
			this.mCtrl = control;
			this.mCancle = onCancel;
			this.mOk = onOK;
		}

        ///<summary>
        /// Constructs an extension by passing in control, and OnOK TabbedDialogAction
        /// </summary>
        /// <param name="control">The control shown on the tab.</param>
        /// <param name="onOK">The action run on OK.</param>
		public TabbedDialogExtension(System.Windows.Forms.Control control, TabbedDialogAction onOK)
		{
			// Only the OK action is set, so OnCancel and OnHelp both return null.
			this.mCtrl = control;
			this.mOk = onOK;
		}

        /// <summary>
        /// Gets dialog control.
        /// </summary>
        public System.Windows.Forms.Control Control => this.mCtrl;

        /// <summary>
        /// Gets OnCancel action.
        /// </summary>
        ///<value>The object TabbedDialogAction.</value>
		public TabbedDialogAction OnCancel => this.mCancle;

        /// <summary>
        /// Gets OnHelp action.
        /// </summary>
        ///<value>The object TabbedDialogAction or null</value>
		public TabbedDialogAction OnHelp => this.mHelp;

        /// <summary>
        /// Gets OnOK action.
        /// </summary>
        ///<value>The object TabbedDialogAction.</value>
		public TabbedDialogAction OnOk => this.mOk;

		private System.Windows.Forms.Control mCtrl;

		private TabbedDialogAction mCancle;

		private TabbedDialogAction mOk;

		private TabbedDialogAction mHelp;
	}
}
