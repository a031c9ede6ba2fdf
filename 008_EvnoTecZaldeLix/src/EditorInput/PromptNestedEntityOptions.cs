/*
 * Holds nested entity prompt settings: a pick point and a flag saying whether that point is used
 * non-interactively. Both setters call throwIfReadOnly before storing their value.
 */
namespace EvnoTec.ZaldeLix.EditorInput;

using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Geometry;

public sealed partial class PromptNestedEntityOptions : PromptEditorOptions
{
    /// <summary>
    /// Holds the default Point3d until NonInteractivePickPoint is set, because no constructor fills
    /// it.
    /// </summary>
    private Point3d mNonIteractivePickPoint;
    private bool m_useNonInteractivePickPoint;

    public PromptNestedEntityOptions(string messageAndKeywords, string globalKeywords)
      : base(messageAndKeywords, globalKeywords)
    {
        this.m_useNonInteractivePickPoint = false;
    }

    public PromptNestedEntityOptions(string message)
      : base(message)
    {
        this.m_useNonInteractivePickPoint = false;
    }

    internal unsafe PromptNestedEntityOptions(
      char* promptString,
      int pickFlag,
      int initGetFlags,
      char* pKeywords)
      : base(promptString, initGetFlags, pKeywords)
    {
        // Any nonzero pickFlag turns the non-interactive pick point on; zero leaves it off.
        int num = pickFlag != 0 ? 1 : 0;
        this.m_useNonInteractivePickPoint = num != 0;
    }
    /// <summary>
    /// Redeclared with new so that the base AllowNone is public here.
    /// </summary>
    public new bool AllowNone
    {
      [return: MarshalAs(UnmanagedType.U1)] get => base.AllowNone;
      [param: MarshalAs(UnmanagedType.U1)] set => base.AllowNone = value;
    }

    public bool UseNonInteractivePickPoint {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
            return m_useNonInteractivePickPoint;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set {
            throwIfReadOnly();
            m_useNonInteractivePickPoint = value;
        }
    }

    public Point3d NonInteractivePickPoint {
        get
        {
            return mNonIteractivePickPoint;
        }
        set {
            throwIfReadOnly();
            mNonIteractivePickPoint = value;
        }
    }
}
