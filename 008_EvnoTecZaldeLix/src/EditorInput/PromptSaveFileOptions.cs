/*
 * Save-file prompt options whose switches are stored as bits of Flags.
 */
namespace EvnoTec.ZaldeLix.EditorInput;

using System.Runtime.InteropServices;

public sealed class PromptSaveFileOptions : PromptFileOptions
{
  public PromptSaveFileOptions(string message) : base(message)
  {
    // Assigning 1 replaces every bit the base constructor set. Bits 11, 15 and 17 start clear, so
    // DeriveInitialFilenameFromDrawingName reads true while DisplaySaveOptionsMenuItem and
    // ForceOverwriteWarningForScriptsAndLisp read false.
    this.Flags = 1;
  }

  public bool DeriveInitialFilenameFromDrawingName
  {
    // This bit is inverted: a clear bit 11 (2048) means true.
    [return: MarshalAs(UnmanagedType.U1)] get => (this.Flags >> 11 & 1) == 0;
    [param: MarshalAs(UnmanagedType.U1)] set
    {
      if (value)
        this.Flags &= -2049;
      else
        this.Flags |= 2048;
    }
  }

  public bool DisplaySaveOptionsMenuItem
  {
    [return: MarshalAs(UnmanagedType.U1)] get => (this.Flags >> 15 & 1) != 0;
    [param: MarshalAs(UnmanagedType.U1)] set
    {
      if (value)
        this.Flags |= 32768;
      else
        this.Flags &= -32769;
    }
  }

  public bool ForceOverwriteWarningForScriptsAndLisp
  {
    [return: MarshalAs(UnmanagedType.U1)] get => (this.Flags >> 17 & 1) != 0;
    [param: MarshalAs(UnmanagedType.U1)] set
    {
      if (value)
        this.Flags |= 131072;
      else
        this.Flags &= -131073;
    }
  }
}
