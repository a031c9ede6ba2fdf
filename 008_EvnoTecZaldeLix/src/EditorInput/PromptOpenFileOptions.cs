/*
 * Open-file prompt options that start with bit 8 (256) set and bit 9 (512) clear, so SearchPathW
 * reads false and TransferRemoteFiles reads true. Both properties treat a clear bit as true.
 */
namespace EvnoTec.ZaldeLix.EditorInput;

using System.Runtime.InteropServices;

public sealed class PromptOpenFileOptions : PromptFileOptions
{
  public PromptOpenFileOptions(string message) : base(message)
  {
    this.Flags |= 256;
    this.Flags &= -513;
  }

  public bool SearchPathW
  {
    [return: MarshalAs(UnmanagedType.U1)] get => (this.Flags >> 8 & 1) == 0;
    [param: MarshalAs(UnmanagedType.U1)] set
    {
      if (value)
        this.Flags &= -257;
      else
        this.Flags |= 256;
    }
  }

  public bool TransferRemoteFiles
  {
    [return: MarshalAs(UnmanagedType.U1)] get => (this.Flags >> 9 & 1) == 0;
    [param: MarshalAs(UnmanagedType.U1)] set
    {
      if (value)
        this.Flags &= -513;
      else
        this.Flags |= 512;
    }
  }
}
