/*
 * Wraps a native plot style picker. It holds a current style name and a flag for including ByBlock
 * and ByLayer. ShowModal passes both to the native dialog and copies the chosen name back only on
 * success. ShowDialog turns that bool into a WinForms DialogResult.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace EvnoTec.ZaldeLix.Windows
{
    public sealed class PlotStyleDialog
    {

        /// <summary>
        /// IncludeByBlockByLayer starts true, while PlotStyle starts null until a caller sets it.
        /// </summary>
        public PlotStyleDialog()
        {
            this.m_BIncludeByBlockByLayer = true;
        }

        /// <summary>
        /// Maps ShowModal's result: true gives OK and false gives Cancel, so no other DialogResult
        /// is ever returned.
        /// </summary>
        public DialogResult ShowDialog()
        {
 
            bool flag = true;
            DialogResult i;
            if (this.ShowModal() != flag)
            {
                i = DialogResult.Cancel;
            }
            else
            {
                i = DialogResult.OK;
            }
            return i;
        }
		
        [return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool ShowModal()
        {
            // The CAD's plot style dialog starts at the current style; on OK the style chosen is kept.
            char* name = stackalloc char[256];
            bool result;
            // Pinning a null string gives a null pointer, so when PlotStyle was never set, the
            // native call receives no current name.
            fixed (char* current = this.m_Splotstyle)
                result = Module1.zcedPlotStyleDialog(current, this.m_BIncludeByBlockByLayer, name, 256);
            // new string(char*) reads up to the first null character in the 256-char buffer. On
            // false, the previous PlotStyle is left untouched.
            if (result)
                this.m_Splotstyle = new string(name);
            return result;
        }

        public bool IncludeByBlockByLayer
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.m_BIncludeByBlockByLayer;

            }
            [param: MarshalAs(UnmanagedType.U1)]
			set
            {
                this.m_BIncludeByBlockByLayer = value;

            }
        }

        public string PlotStyle
        {
            get
            {
                return this.m_Splotstyle;
            }
            set
            {
                this.m_Splotstyle = value;
            }
        }

        /// <summary>
        /// Backs IncludeByBlockByLayer; its value is sent to the native dialog on every ShowModal.
        /// </summary>
        private bool m_BIncludeByBlockByLayer;

        /// <summary>
        /// Current or chosen style name; it is both the dialog's input and its output.
        /// </summary>
        private string m_Splotstyle;


    }
}
