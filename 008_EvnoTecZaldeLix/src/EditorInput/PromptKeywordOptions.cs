/*
 * Keyword prompt settings that add no state of their own. The constructors pass the prompt,
 * keyword and native arguments to the base, and the class makes the base AllowArbitraryInput and
 * AllowNone properties public by redeclaring them with new.
 */
namespace EvnoTec.ZaldeLix.EditorInput;

using System.Runtime.InteropServices;

public sealed partial class PromptKeywordOptions : PromptEditorOptions
{
  public PromptKeywordOptions(string messageAndKeywords, string globalKeywords)
    : base(messageAndKeywords, globalKeywords)
  {
  }

  public PromptKeywordOptions(string message) : base(message)
  {
  }

  /// <summary>
  /// Builds the options from raw character pointers instead of strings.
  /// </summary>
  internal unsafe PromptKeywordOptions(
    char* promptString,
    int initGetFlags,
    char* pKeywords)
    : base(promptString, initGetFlags, pKeywords)
  {
  }

  public new bool AllowArbitraryInput
  {
    [return: MarshalAs(UnmanagedType.U1)] get => base.AllowArbitraryInput;
    [param: MarshalAs(UnmanagedType.U1)] set => base.AllowArbitraryInput = value;
  }

  public new bool AllowNone
  {
    [return: MarshalAs(UnmanagedType.U1)] get => base.AllowNone;
    [param: MarshalAs(UnmanagedType.U1)] set => base.AllowNone = value;
  }
}
