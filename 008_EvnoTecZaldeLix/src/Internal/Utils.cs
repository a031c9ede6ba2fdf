/*
 * Gives keyboard focus to the drawing view through native calls. HelpCenter holds no state and its
 * constructor does nothing.
 */
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Internal
{
    public class HelpCenter
    {
		public HelpCenter()
		{
		}
    }

    public class Utils
    {
        public unsafe static void SetFocusToDwgView()
        {
            CView* cview = Module1.zcedGetZcadDwgView();
            // When there is no drawing view, the call does nothing.
            if (cview != null)
            {
                Module1.SetFocus((CWnd*) cview);
            }
        }
	}
}
