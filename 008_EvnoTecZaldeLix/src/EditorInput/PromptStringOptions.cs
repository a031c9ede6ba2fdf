/*
 * String prompt settings: whether spaces are accepted, and a default value kept in the base's
 * DefaultValueWorker and read back as a string.
 */
namespace EvnoTec.ZaldeLix.EditorInput;

using System.Runtime.InteropServices;

public sealed partial class PromptStringOptions : PromptEditorOptions
{
  private bool mAllowSpaces;

  public PromptStringOptions(string message) : base(message)
  {
  }

  /// <summary>
  /// Passes a null pointer in place of the keywords.
  /// </summary>
  internal unsafe PromptStringOptions(char* promptString, int initGetFlags)
    : base(promptString, initGetFlags, (char*) 0)
  {
  }

  public bool AllowSpaces
  {
    [return: MarshalAs(UnmanagedType.U1)] get => this.mAllowSpaces;
    [param: MarshalAs(UnmanagedType.U1)] set
    {
      this.throwIfReadOnly();
      this.mAllowSpaces = value;
    }
  }

  public new bool UseDefaultValue
  {
    [return: MarshalAs(UnmanagedType.U1)] get => base.UseDefaultValue;
    [param: MarshalAs(UnmanagedType.U1)] set => base.UseDefaultValue = value;
  }

    public string DefaultValue
    {
        // The cast throws if DefaultValueWorker holds a non-string object.
        get => (string)this.DefaultValueWorker;
        set => DefaultValueWorker = value;
    }
}
