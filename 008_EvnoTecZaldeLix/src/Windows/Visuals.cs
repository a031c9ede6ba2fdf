/*
 * Static access to application visuals. The private constructor blocks instances. ApplicationIcon
 * asks the native side for an icon handle and wraps it in a System.Drawing.Icon.
 */
using System;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;
using System.Drawing;

namespace EvnoTec.ZaldeLix.Windows
{
    public sealed class Visuals
    {
        /// <summary>
        /// Private so the class serves only as a holder of static members.
        /// </summary>
        private Visuals()
        {
        }

        private static unsafe System.Drawing.Image GetZcUiBitmap(char* str)
        {
            return null;
        }



        /// <summary>
        /// Builds a new Icon on each read from the handle returned by ZcUiGetApplicationIcon.
        /// </summary>
        public static System.Drawing.Icon ApplicationIcon
        {
            get
            {
                 unsafe
                {
                    IntPtr a;
                    HICON__* hicon__ = Module1.ZcUiGetApplicationIcon(0, false);
                    a = new System.IntPtr((void*)hicon__);

                    // Icon.FromHandle wraps the handle without taking ownership, so disposing the
                    // returned Icon does not destroy the native icon.
                    return Icon.FromHandle(a);
                }
            }
        }

        public static System.Drawing.Image PickBitmap
        {
            get
            {
                return null;
            }
        }

        public static System.Drawing.Image PickSetBitmap
        {
            get
            {
                return null;
            }
        }
    }
}
