/*
 * Holds integer prompt settings: a lower and an upper limit, plus a write-only default that is
 * passed to the base class's DefaultValueWorker.
 */
namespace EvnoTec.ZaldeLix.EditorInput;


public sealed partial class PromptIntegerOptions : PromptNumericalOptions
{
  private int mIntLower;
  private int mIntUpper;

  public PromptIntegerOptions(
    string messageAndKeywords,
    string globalKeywords,
    int lowerLimit,
    int upperLimit)
    : base(messageAndKeywords, globalKeywords)
  {
    this.mIntLower = lowerLimit;
    this.mIntUpper = upperLimit;
  }

  public PromptIntegerOptions(string messageAndKeywords, string globalKeywords)
    : base(messageAndKeywords, globalKeywords)
  {
    // Without explicit limits, the whole int range is accepted.
    this.mIntLower = int.MinValue;
    this.mIntUpper = int.MaxValue;
  }

  public PromptIntegerOptions(string message)
    : base(message)
  {
    this.mIntLower = int.MinValue;
    this.mIntUpper = int.MaxValue;
  }

    public int DefaultValue
    {
        set => DefaultValueWorker = value;
    }

  public int LowerLimit
  {
    get => this.mIntLower;
    // The limit setters neither compare lower with upper nor call throwIfReadOnly.
    set => this.mIntLower = value;
  }

  public int UpperLimit
  {
    get => this.mIntUpper;
    set => this.mIntUpper = value;
  }
}
