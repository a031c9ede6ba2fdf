/*
 * Static application helpers for system variables and for showing dialogs. GetSystemVariable and
 * SetSystemVariable move values between .NET objects and native result buffers through Marshaler,
 * and treat any status other than 5100 from the native call as failure. The dialog helpers pick an
 * owner window through GetSafeOwner. When asked, they attach load and close handlers that keep a
 * form's bounds. Each modal loop runs inside a floating-window hook that is disposed once the
 * dialog returns.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows.Interop;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;
using Microsoft.VisualC.MFC;

using Window = System.Windows.Window;
using IWin32Window = System.Windows.Forms.IWin32Window;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
   public partial class Application
   {
      /// <summary>Reads a system variable: a string, a short, an int, a double or a point; null when unknown.</summary>
      public static unsafe object GetSystemVariable(string name)
      {
         // The native call fills this stack buffer; only the first converted value is returned, so
         // a conversion that yields no values also gives null.
         resbuf result;
         fixed (char* n = name)
         {
            if (Module1.zcedGetVar(n, &result) != 5100)
               return null;
         }
         TypedValue[] values = Marshaler.ResbufToTypedValues((IntPtr)(&result));
         return values.Length == 0 ? null : values[0].Value;
      }

      /// <summary>Sets a system variable; an unknown or read-only one, or a value of the wrong kind, throws.</summary>
      public static unsafe void SetSystemVariable(string name, object value)
      {
         // The type code is picked by the value's runtime type, checked in this order. For
         // example, (short)3 gets 5003, not 5010, and a long, float or bool matches nothing and
         // gets 0.
         int code = value is string ? 5005 : value is short ? 5003 : value is int ? 5010
                  : value is double ? 5001 : value is Geometry.Point3d ? 5009 : 0;
         if (code == 0)
            throw new ArgumentException("Unsupported value type", nameof(value));
         // The buffer is allocated only after the type check has passed, and the finally below
         // frees it whether zcedSetVar succeeds or its failure throws.
         IntPtr rb = Marshaler.TypedValuesToResbuf(new[] { new TypedValue(code, value) });
         try
         {
            fixed (char* n = name)
            {
               if (Module1.zcedSetVar(n, (resbuf*)rb) != 5100)
                  throw new Runtime.Exception(ErrorStatus.InvalidInput, "Cannot set system variable " + name);
            }
         }
         finally
         {
            Marshaler.FreeResbuf(rb);
         }
      }

      private static unsafe void removeReactorFlag(int flag)
      {
         // Without an application reactor there is nothing to clear, so the call does nothing.
         if (null != mApplicationReactor)
         {
            Module1.RemoveApplicationReactor(mApplicationReactor, flag);
         }
      }

      /// <summary>
      /// Shows the form modally, owned by the given window or else by the main window; its bounds
      /// are restored from and saved to its dialog section when asked. The program's floating windows
      /// are hidden while it is open.
      /// </summary>
      public static unsafe DialogResult ShowModalDialog(IWin32Window owner, Form formToShow, bool persistSizeAndPosition)
      {
         if (owner == null)
         {
            // A null owner is replaced by whatever GetSafeOwner returns for null, wrapped as a
            // WinForms owner.
            owner = new CWin32Window(GetSafeOwner(null));
         }
         if (persistSizeAndPosition)
         {
            formToShow.Load += new System.EventHandler(OnFormLoadInternal);
            formToShow.Closed += new System.EventHandler(OnFormClosedInternal);
         }
         try
         {
            using (new FloatingWindowsHookWinForm(formToShow))
               return formToShow.ShowDialog(owner);
         }
         finally
         {
            if (persistSizeAndPosition)
            {
               // Removing a newly built delegate works because delegates to the same static method
               // compare equal. Detaching here keeps a second showing of the same form from
               // getting the handlers twice.
               formToShow.Load -= new System.EventHandler(OnFormLoadInternal);
               formToShow.Closed -= new System.EventHandler(OnFormClosedInternal);
            }
         }
      }

      public static unsafe DialogResult ShowModalDialog(IntPtr owner, Form formToShow, bool persistSizeAndPosition)
      {
         // IntPtr.Zero becomes a null HWND, so GetSafeOwner picks the owner just as on the null
         // path above.
         return ShowModalDialog(new CWin32Window(GetSafeOwner((HWND__*)owner)), formToShow, persistSizeAndPosition);
      }

      public static unsafe void ShowModelessDialog(IntPtr owner, Form formToShow, bool persistSizeAndPosition)
      {
         // IntPtr.Zero gives a null owner to the IWin32Window overload, while the modal IntPtr
         // overload always sends the handle through GetSafeOwner.
         ShowModelessDialog(owner == IntPtr.Zero ? null : new CWin32Window((HWND__*)owner), formToShow, persistSizeAndPosition);
      }

      public static unsafe bool? ShowModalWindow(IntPtr owner, Window formToShow, bool persistSizeAndPosition)
      {
         formToShow.SourceInitialized += new System.EventHandler(OnWpfFormLoadIcon);
         if (persistSizeAndPosition)
         {
            formToShow.SourceInitialized += new System.EventHandler(OnWpfFormLoadPosition);
            formToShow.Closed += new System.EventHandler(OnWpfFormClosedPosition);
         }
         // The owner is set before ShowDialog starts the modal loop, and the handle first goes
         // through GetSafeOwner as on the WinForms path.
         new WindowInteropHelper(formToShow).Owner = (IntPtr)GetSafeOwner((HWND__*)owner);
         using (new FloatingWindowsHookWPF(formToShow))
            return formToShow.ShowDialog();
      }
   }
}
