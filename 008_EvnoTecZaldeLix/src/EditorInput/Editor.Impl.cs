using System;
using System.Globalization;
using EvnoTec.ZaldeLix.ApplicationServices;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed partial class Editor
    {
        /// <summary>Writes the formatted text on the command line.</summary>
        public unsafe void WriteMessage(string message, params object[] parameter)
        {
            string text = parameter == null || parameter.Length == 0 ? message : string.Format(CultureInfo.CurrentCulture, message, parameter);
            fixed (char* t = text)
                Module1.zcutPrintf(t);
        }
    }
}
