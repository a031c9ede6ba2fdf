/*
 * Declares two empty structs with no fields. Module1 uses them only as pointer types and reads
 * their flag word and managed-object slots at fixed byte offsets.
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
  public struct MgDocEditorReactorImp
  {
    
  }

  public struct MgDocMangerReactorImp
  { }
}
