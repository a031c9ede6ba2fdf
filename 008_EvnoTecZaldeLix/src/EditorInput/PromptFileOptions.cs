/*
 * Gathers the settings for a file prompt and turns them into the strings a file dialog or
 * command-line prompt needs. Boolean options are stored as single bits of mFileFlags, which the
 * derived open and save classes reach through the protected Flags property. The Filter string
 * alternates descriptions and pattern lists separated by '|', and GetDescriptions and
 * GetExtensions each split it into a flat list. The dialog caption and dialog name fall back to
 * the prompt message when they are unset.
 */
namespace EvnoTec.ZaldeLix.EditorInput;

using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

public abstract partial class PromptFileOptions
{
  private string m_caption;
  private string m_dialogName;
  private string mFileFilter;
  private int m_filterIndex;
  private int mFileFlags;
  private string m_initialDirectory;
  private string m_initialFileName;
  private string mPromptForFile;
  private bool m_showReadOnly;

  protected PromptFileOptions(string message)
  {
    this.mPromptForFile = message;
    // Clears bit 10 (1024), which AllowUrls reads inverted, so URLs start out allowed.
    this.mFileFlags &= -1025;
  }

  private string GetCommandLinePrompt() => this.mPromptForFile;

  private string GetDescriptions()
  {
    if (this.mFileFilter == null)
      return (string) null;
    StringBuilder stringBuilder = new StringBuilder();
    string[] strArray = this.mFileFilter.Split('|');
    // An odd number of '|'-separated parts means a description has no pattern list, so the filter
    // is rejected.
    if (strArray.Length % 2 != 0)
      throw new ArgumentException("Bad filter string");
    char[] chArray = new char[1]{ ';' };
    for (int index1 = 0; index1 < strArray.Length; index1 += 2)
    {
      if (strArray[index1].Length > 0)
      {
        if (stringBuilder.Length != 0)
          stringBuilder.Append('|');
        stringBuilder.Append(strArray[index1]);
        // The description stands once for each of its patterns, so it lines up with GetExtensions.
        string[] source = strArray[index1 + 1].Split(chArray);
        for (int index2 = 1; index2 < source.Length; ++index2)
          stringBuilder.Append('|').Append(strArray[index1]);
      }
    }
    return stringBuilder.ToString();
  }

  private string GetDialogCaption() => this.m_caption ?? this.mPromptForFile;

  private string GetDialogName()
  {
    if (this.m_dialogName != null)
      return this.m_dialogName;
    string str = this.m_caption ?? this.mPromptForFile;
    // Spaces become underscores, so the caption "Open drawing" gives the name "Open_drawing"; the
    // result is null when no name, caption or message is set.
    return str == null ? (string) null : str.Replace(" ", "_");
  }

  private string GetExtensions()
  {
    if (this.mFileFilter == null)
      return (string) null;
    StringBuilder stringBuilder = new StringBuilder();
    string[] strArray1 = this.mFileFilter.Split('|');
    int length = strArray1.Length;
    if (length % 2 != 0)
      throw new ArgumentException("Bad filter string");
    char[] chArray = new char[1]{ ';' };
    for (int index1 = 1; index1 < length; index1 += 2)
    {
      string[] strArray2 = strArray1[index1].Split(chArray);
      for (int index2 = 0; index2 < strArray2.Length; ++index2)
      {
        if (stringBuilder.Length != 0)
          stringBuilder.Append(';');
        // Substring(2) drops the first two characters of each pattern: "Text|*.txt;*.log|All|*.*"
        // yields "txt;log;*", while GetDescriptions gives "Text|Text|All". A pattern shorter than
        // two characters throws ArgumentOutOfRangeException.
        stringBuilder.Append(strArray2[index2].Substring(2));
      }
    }
    return stringBuilder.ToString();
  }

  protected int Flags
  {
    get => this.mFileFlags;
    set => this.mFileFlags = value;
  }

  protected bool ShowReadOnlyCore
  {
    [return: MarshalAs(UnmanagedType.U1)] get => this.m_showReadOnly;
    [param: MarshalAs(UnmanagedType.U1)] set => this.m_showReadOnly = value;
  }

  public bool AllowUrls
  {
    // A clear bit 10 means URLs are allowed; setting true clears the bit and setting false sets
    // it.
    [return: MarshalAs(UnmanagedType.U1)] get => (this.mFileFlags >> 10 & 1) == 0;
    [param: MarshalAs(UnmanagedType.U1)] set
    {
      if (value)
        this.mFileFlags &= -1025;
      else
        this.mFileFlags |= 1024;
    }
  }

  public string DialogCaption
  {
    get => this.GetDialogCaption();
    set => this.m_caption = value;
  }

  public string DialogName
  {
    get => this.GetDialogName();
    set => this.m_dialogName = value;
  }

  public string Filter
  {
    get => this.mFileFilter;
    set => this.mFileFilter = value;
  }

  public int FilterIndex
  {
    get => this.m_filterIndex;
    set => this.m_filterIndex = value;
  }

  public string InitialDirectory
  {
    get => this.m_initialDirectory;
    set
    {
      if (value != null)
      {
        char[] chArray = new char[1]
        {
          Path.DirectorySeparatorChar
        };
        // Trailing separators are trimmed and exactly one is added back, so with '\' as the
        // separator C:\data\\ becomes C:\data\.
        this.m_initialDirectory = value.TrimEnd(chArray) + new string(chArray[0], 1);
      }
      else
        this.m_initialDirectory = (string) null;
    }
  }

  public string InitialFileName
  {
    get => this.m_initialFileName;
    set => this.m_initialFileName = value;
  }

  public string Message
  {
    get => this.mPromptForFile;
    set => this.mPromptForFile = value;
  }

  public bool PreferCommandLine
  {
    // Bit 19 (524288) stays set for as long as the command line is preferred.
    [return: MarshalAs(UnmanagedType.U1)] get => (this.mFileFlags >> 19 & 1) != 0;
    [param: MarshalAs(UnmanagedType.U1)] set
    {
      if (value)
        this.mFileFlags |= 524288;
      else
        this.mFileFlags &= -524289;
    }
  }
}
