/*
 * Point prompt options that also record whether a base point is used.
 */
namespace EvnoTec.ZaldeLix.EditorInput;

using EvnoTec.ZaldeLix.Geometry;
using System.Runtime.InteropServices;

public partial class PromptPointOptions : PromptCornerOptions
{
  private bool m_useBasePoint;

  internal unsafe PromptPointOptions(
    ZcGePoint3d* pointIn,
    char* promptString,
    int initGetFlags,
    char* pKeywords)
    : base(pointIn, promptString, initGetFlags, pKeywords)
  {
      // A base point is used exactly when the caller supplies a non-null point. UseBasePoint can
      // change this later unless the options are read-only.
      this.m_useBasePoint = (System.IntPtr)pointIn != System.IntPtr.Zero;
  }

  public bool UseBasePoint
  {
    [return: MarshalAs(UnmanagedType.U1)] get => this.m_useBasePoint;
    [param: MarshalAs(UnmanagedType.U1)] set
    {
      this.throwIfReadOnly();
      this.m_useBasePoint = value;
    }
  }
}
