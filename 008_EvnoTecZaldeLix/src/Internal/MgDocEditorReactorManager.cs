/*
 * Declares an empty public class in the Internal namespace. It has no members, so nothing else in
 * the shown code creates or calls it.
 */
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Windows.Forms;
using Microsoft.VisualC;
using System.Diagnostics.Contracts;
using Microsoft.Win32;
using EvnoTec.ZaldeLix.Internal;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Windows;
using std;
using ATL;

#nullable disable
namespace EvnoTec.ZaldeLix.Internal
{
  public class MgDocEditorReactorManager
  {
  }
}
