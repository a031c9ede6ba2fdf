/*
 * Defines the option objects handed to editor prompts. The base class holds the prompt message, a
 * keyword collection, an optional default value and a read-only switch. A middle layer packs input
 * restrictions into one integer of bit flags, and concrete types cover numbers, angles, corners,
 * distances, doubles and drags. Options built from managed strings stay writable. Those built from
 * native character pointers are read-only, and any setter that checks m_readOnly then throws
 * InvalidOperationException. FormatPrompt turns message, keywords and default into the text shown
 * to the user, and ApplyDefaults rewrites a returned status code when a default applies.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using Zcad;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;
using System.ComponentModel;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
  /// <summary>
  /// Pairs a class descriptor with a flag choosing exact match; both fields stay publicly writable
  /// after construction.
  /// </summary>
  class AllowedClass
  {
    public RXClass ClassToMatch;
    public bool ExactMatch;

    public AllowedClass( RXClass classToMatch, bool exactMatch )
    {
      this.ClassToMatch = classToMatch;
      this.ExactMatch = exactMatch;
    }
  }

    public abstract class PromptOptions
    {
        /// <summary>
        /// Native-pointer constructors produce read-only options; the default object, if any, is
        /// stored as given.
        /// </summary>
        internal unsafe PromptOptions(char* promptString, char* pKeywords, object defVal)
        {
            CommonInitReadOnly(promptString, pKeywords, defVal);
        }

        internal unsafe PromptOptions(char* promptString, char* pKeywords)
        {
            CommonInitReadOnly(promptString, pKeywords, null);
        }

        /// <summary>
        /// Fields are reset first, then the combined text is split by PromptTextParser into the
        /// message and keyword collection.
        /// </summary>
        protected internal PromptOptions(string messageAndKeywords, string globalKeywords)
        {
            this.mInputMessage = null;
            this.mKeywordCol = null;
            this.m_readOnly = false;
            this.mbAppendKeys = true;
            this.mDefaultVal = null;
            SetMessageAndKeywords(messageAndKeywords, globalKeywords);
        }

        /// <summary>
        /// The fields are assigned before the null check, but a null message still fails
        /// construction with ArgumentException.
        /// </summary>
        protected internal PromptOptions(string message)
        {
            this.mInputMessage = message;
            this.mKeywordCol = null;
            this.m_readOnly = false;
            this.mbAppendKeys = true;
            this.mDefaultVal = null;
            if (message == null)
            {
                throw new ArgumentException();
            }
        }

        /// <summary>
        /// Strips any run of trailing spaces and colons, e.g. "Width : " becomes "Width".
        /// </summary>
        internal static string TrimTrailingCharacters(string message)
        {
            return message.TrimEnd(new char[] { ' ', ':' });
        }

        private void CommonInit(string message)
        {
            this.mInputMessage = message;
            this.mKeywordCol = null;
            this.m_readOnly = false;
            this.mbAppendKeys = true;
            this.mDefaultVal = null;
        }

        /// <summary>
        /// promptString is read as a NUL-terminated character sequence. When pKeywords is null,
        /// mKeywordCol is left untouched (null on a new object) and is created empty later by
        /// Keywords or FormatPrompt.
        /// </summary>
        private unsafe void CommonInitReadOnly(char* promptString, char* pKeywords, object defVal)
        {
            this.mInputMessage = new string(promptString);
            this.m_readOnly = true;
            this.mbAppendKeys = true;
            this.mDefaultVal = defVal;
            if (pKeywords != null)
            {
                this.mKeywordCol = new KeywordCollection(pKeywords);
            }
        }

        /// <summary>
        /// Base implementation returns null; derived prompt types that run a prompt are expected to
        /// override it.
        /// </summary>
        protected internal virtual PromptResult DoIt()
        {
            return null;
        }

        /// <summary>
        /// Builds the prompt text: the message without trailing spaces or colons, then the keyword
        /// display text if AppendKeywordsToMessage is set and that text is non-null, then "
        /// &lt;default&gt;" if a default exists, then ": ". Example: message "Pick width :",
        /// default 2.5 and a null keyword display string give "Pick width &lt;2.5&gt;: ".
        /// </summary>
        protected internal string FormatPrompt()
        {
            StringBuilder builder;
            string givenKeywords;
            // Trimming first keeps a message that already ends in ": " from getting a second
            // separator.
            string unstyledMessage = this.mInputMessage.TrimEnd(new char[] { ' ', ':' });
            if (this.mKeywordCol == null)
            {
                // Creates the collection on first use, so this method works even when no keywords
                // were ever given.
                this.mKeywordCol = new KeywordCollection();
            }
            // Whether a default value exists is passed on to shape the keyword display text.
            givenKeywords = this.mKeywordCol.GetDisplayString(this.mDefaultVal != null);
            if (this.mbAppendKeys && (givenKeywords != null))
            {
                // The capacity covers the message, keywords and joining space; the default and the
                // ": " suffix simply grow the builder.
                builder = new StringBuilder(unstyledMessage.Length + givenKeywords.Length + 2);
                builder.AppendFormat("{0} {1}", unstyledMessage, givenKeywords);
            }
            else
            {
                builder = new StringBuilder(unstyledMessage);
            }
            if (this.mDefaultVal != null)
            {
                builder.AppendFormat(" <{0}>", this.GetDefaultValueString());
            }
            builder.Append(": ");
            // Removes leading spaces, e.g. when the trimmed message is empty and only the keyword
            // text remains after the joining space.
            return builder.ToString().TrimStart(new char[] { ' ' });
        }

        /// <summary>
        /// Virtual so a derived option can format its default differently; FormatPrompt only calls
        /// it when a default is set.
        /// </summary>
        protected internal virtual string GetDefaultValueString()
        {
            object defaultValue = this.mDefaultVal;
            if (defaultValue == null)
            {
                // Reached only when called directly with no default stored.
                throw new NullReferenceException("DefaultValue is not set.");
            }
            return defaultValue.ToString();
        }

        /// <summary>
        /// Replaces both the message and the whole keyword collection with the parser's results,
        /// dropping keywords added before.
        /// </summary>
        public void SetMessageAndKeywords(string messageAndKeywords, string globalKeywords)
        {
            if (this.m_readOnly)
            {
                throw new InvalidOperationException();
            }
            PromptTextParser parser = new PromptTextParser();
            parser.Parse(messageAndKeywords, globalKeywords);
            this.mInputMessage = parser.Prompt;
            this.mKeywordCol = parser.Keywords;
        }

        /// <summary>
        /// Shared guard used by the derived options' setters.
        /// </summary>
        private protected void throwIfReadOnly()
        {
            if (m_readOnly)
            {
                throw new InvalidOperationException();
            }
        }

        /// <summary>
        /// Getter throws when no default is stored. The setter stores any object, and storing null
        /// turns the default off, since UseDefaultValue tests for null.
        /// </summary>
        private protected object DefaultValueWorker
        {
            get
            {
                object defaultValue = this.mDefaultVal;
                if (defaultValue == null)
                {
                    throw new NullReferenceException("DefaultValue is not set.");
                }
                return defaultValue;
            }
            set
            {
                if (m_readOnly)
                {
                    throw new InvalidOperationException();
                }
                this.mDefaultVal = value;
            }
        }

        /// <summary>
        /// Reads true whenever a default object is stored. Setting false clears it; setting true
        /// leaves the stored value as it is, so a default is only created through a DefaultValue
        /// setter.
        /// </summary>
        private protected bool UseDefaultValue
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (this.mDefaultVal != null);
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                if (m_readOnly)
                {
                    throw new InvalidOperationException();
                }
                if (!value)
                {
                    this.mDefaultVal = null;
                }
            }
        }

        /// <summary>
        /// True only when a keyword collection exists and it names a default keyword; does not
        /// create the collection.
        /// </summary>
        private protected bool HasDefaultKeyword
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((this.mKeywordCol != null) && (this.mKeywordCol.Default != null));
            }
        }

        /// <summary>
        /// Read by FormatPrompt to decide whether keyword text follows the message.
        /// </summary>
        public bool AppendKeywordsToMessage
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.mbAppendKeys;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                if (m_readOnly)
                {
                    throw new InvalidOperationException();
                }
                this.mbAppendKeys = value;
            }
        }

        public bool IsReadOnly
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.m_readOnly;
            }
        }

        /// <summary>
        /// Never returns null: an empty collection is created and kept on first access.
        /// </summary>
        public KeywordCollection Keywords
        {
            get
            {
                if (this.mKeywordCol == null)
                {
                    this.mKeywordCol = new KeywordCollection();
                }
                return this.mKeywordCol;
            }
        }

        public string Message
        {
            get
            {
                return this.mInputMessage;
            }
            set
            {
                if (m_readOnly)
                {
                    throw new InvalidOperationException();
                }
                this.mInputMessage = value;
            }
        }

        /// <summary>
        /// mDefaultVal doubles as the "has default" flag: null means no default.
        /// </summary>
        private bool mbAppendKeys;
        private object mDefaultVal;
        private KeywordCollection mKeywordCol;
        private string mInputMessage;
        /// <summary>
        /// Set to true only in CommonInitReadOnly; nothing shown here clears it.
        /// </summary>
        private bool m_readOnly;
    }

    public abstract partial class PromptEditorOptions : PromptOptions
    {
        /// <summary>
        /// The native constructors take the flag word as given; the string constructors start from
        /// 1, which sets bit 0 and so makes AllowNone read false.
        /// </summary>
        internal unsafe PromptEditorOptions(char* promptString, int initGetFlags, char* pKeywords, object defVal)
            : base(promptString, pKeywords, defVal)
        {
            m_initGetFlags = initGetFlags;
        }

        internal unsafe PromptEditorOptions(char* promptString, int initGetFlags, char* pKeywords)
            : base(promptString, pKeywords)
        {
            m_initGetFlags = initGetFlags;
        }

        protected internal PromptEditorOptions(string messageAndKeywords, string globalKeywords)
            : base(messageAndKeywords, globalKeywords)
        {
            m_initGetFlags = 1;
        }

        protected internal PromptEditorOptions(string message)
            : base(message)
        {
            m_initGetFlags = 1;
        }

        /// <summary>
        /// Only status 5000 is rewritten. If a default value is stored, the status becomes 5100 and
        /// the default object is returned in place of value. Otherwise, if a default keyword
        /// exists, that keyword becomes the string result and the status becomes -5005. Any other
        /// status returns value unchanged.
        /// </summary>
        private protected unsafe object ApplyDefaults(int* retcode, ref string stringResult, object value)
        {
            if (*retcode == 5000)
            {
                // The default value wins over a default keyword when both are set.
                if (this.UseDefaultValue)
                {
                    *retcode = 5100;
                    return base.DefaultValueWorker;
                }
                if (this.HasDefaultKeyword)
                {
                    stringResult = Keywords.Default;
                    *retcode = -5005;
                }
            }
            return value;
        }

        /// <summary>
        /// Overload for prompts that return no value object; only the status and string result can
        /// change.
        /// </summary>
        private protected unsafe void ApplyDefaults(int* retcode, ref string stringResult)
        {
            ApplyDefaults(retcode, ref stringResult, null);
        }

        private void CommonInit()
        {
            m_initGetFlags = 1;
        }

        /// <summary>
        /// Bit 7 (value 128), read directly: set means true. Clearing uses -129, which is ~128.
        /// </summary>
        private protected bool AllowArbitraryInput
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((uint)m_initGetFlags) >> 7) & 1) != 0;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                if (value)
                {
                    throwIfReadOnly();
                    m_initGetFlags |= 128;
                }
                else
                {
                    throwIfReadOnly();
                    m_initGetFlags &= -129;
                }
            }
        }

        /// <summary>
        /// Bit 2 (value 4), inverted: the property reads true while the bit is clear. With the
        /// string constructors' start value of 1 the bit is clear, so negatives are allowed.
        /// Setting true clears it with -5 (~4).
        /// </summary>
        private protected bool AllowNegative
        {
            // Note: this is an inverted bit
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (~(((uint)m_initGetFlags) >> 2) & 1) != 0;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                if (value)
                {
                    throwIfReadOnly();
                    m_initGetFlags &= -5;
                }
                else
                {
                    throwIfReadOnly();
                    m_initGetFlags |= 4;
                }
            }
        }

        /// <summary>
        /// Bit 0 (value 1), inverted. The start value 1 has this bit set, so AllowNone reads false
        /// until set true, which clears it with -2 (~1).
        /// </summary>
        private protected bool AllowNone
        {
            // Note: this is an inverted bit
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (~m_initGetFlags & 1) != 0;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                if (value)
                {
                    throwIfReadOnly();
                    m_initGetFlags &= -2;
                }
                else
                {
                    throwIfReadOnly();
                    m_initGetFlags |= 1;
                }
            }
        }

        /// <summary>
        /// Bit 1 (value 2), inverted. With flags 1 the bit is clear, so zero is allowed; setting
        /// false ORs in 2, giving 3.
        /// </summary>
        private protected bool AllowZero
        {
            // Note: this is an inverted bit
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (~(((uint)m_initGetFlags) >> 1) & 1) != 0;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                if (value)
                {
                    throwIfReadOnly();
                    m_initGetFlags &= -3;
                }
                else
                {
                    throwIfReadOnly();
                    m_initGetFlags |= 2;
                }
            }
        }

        /// <summary>
        /// Bit 3 (value 8), inverted. Setting true clears it with -9 (~8); flags 1 therefore read
        /// as limits checked.
        /// </summary>
        private protected bool LimitsChecked
        {
            // Note: this is an inverted bit
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (~(((uint)m_initGetFlags) >> 3) & 1) != 0;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                if (value)
                {
                    throwIfReadOnly();
                    m_initGetFlags &= -9;
                }
                else
                {
                    throwIfReadOnly();
                    m_initGetFlags |= 8;
                }
            }
        }

        /// <summary>
        /// Bit 6 (value 64), direct. Setting true ORs in 64, e.g. 1 becomes 65; false clears it
        /// with -65.
        /// </summary>
        private protected bool Only2d
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((uint)m_initGetFlags) >> 6) & 1) != 0;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                if (value)
                {
                    throwIfReadOnly();
                    m_initGetFlags |= 64;
                }
                else
                {
                    throwIfReadOnly();
                    m_initGetFlags &= -65;
                }
            }
        }

        /// <summary>
        /// Bit 5 (value 32), direct. Setting true ORs in 32; false clears it with -33.
        /// </summary>
        private protected bool UseDashedLine
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return ((((uint)m_initGetFlags) >> 5) & 1) != 0;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                if (value)
                {
                    throwIfReadOnly();
                    m_initGetFlags |= 32;
                }
                else
                {
                    throwIfReadOnly();
                    m_initGetFlags &= -33;
                }
            }
        }

        /// <summary>
        /// Replaces the whole flag word at once, so every bit-backed property above changes
        /// together.
        /// </summary>
        private int InitGetFlags
        {
            get
            {
                return m_initGetFlags;
            }
            set
            {
                throwIfReadOnly();
                m_initGetFlags = value;
            }
        }

        /// <summary>
        /// Holds every bit-backed restriction above in one word; bits 0 to 3 have inverted meaning
        /// and bits 5 to 7 direct meaning.
        /// </summary>
        private int m_initGetFlags;
    }

    /// <summary>
    /// Exposes the base flag properties publicly for numeric prompts. The constructors are private
    /// protected, so only types derived in the same assembly can build one.
    /// </summary>
    public class PromptNumericalOptions : PromptEditorOptions
    {
        private protected unsafe PromptNumericalOptions(char* promptString, int initGetFlags, char* pKeywords, object defVal)
            : base(promptString, initGetFlags, pKeywords, defVal)
        {
        }

        private protected unsafe PromptNumericalOptions(char* promptString, int initGetFlags, char* pKeywords)
            : base(promptString, initGetFlags, pKeywords)
        {
        }

        private protected PromptNumericalOptions(string messageAndKeywords, string globalKeywords)
            : base(messageAndKeywords, globalKeywords)
        {
        }

        private protected PromptNumericalOptions(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Each public property forwards to the protected base property of the same name, so the
        /// read-only check and bit handling stay in one place.
        /// </summary>
        public bool AllowArbitraryInput
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return base.AllowArbitraryInput;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                base.AllowArbitraryInput = value;
            }
        }

        public bool AllowNegative
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return base.AllowNegative;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                base.AllowNegative = value;
            }
        }

        public bool AllowNone
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return base.AllowNone;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                base.AllowNone = value;
            }
        }

        public bool AllowZero
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return base.AllowZero;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                base.AllowZero = value;
            }
        }

        /// <summary>
        /// Inherits the base behaviour: setting false removes any default, setting true stores
        /// nothing.
        /// </summary>
        public bool UseDefaultValue
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return base.UseDefaultValue;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                base.UseDefaultValue = value;
            }
        }
    }

  public sealed partial class PromptAngleOptions : PromptEditorOptions
  {
    /// <summary>
    /// Angle options start with UseAngleBase true and UseBasePoint false; BasePoint keeps the
    /// default point value until set.
    /// </summary>
    public PromptAngleOptions( string messageAndKeywords, string globalKeywords )
      :base(messageAndKeywords, globalKeywords)
    {
      m_useBasePoint = false;
      mUseAngleBase = true;
    }
    
    public PromptAngleOptions( string message )
      :base(message)
    {
      m_useBasePoint = false;
      mUseAngleBase = true;
    }

    public bool AllowArbitraryInput
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.AllowArbitraryInput;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.AllowArbitraryInput = value;
        }
    }

    public bool AllowNone
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.AllowNone;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.AllowNone = value;
        }
  }

    public bool AllowZero
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.AllowZero;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.AllowZero = value;
        }
    }

    /// <summary>
    /// The setter checks read-only; the getter returns the stored point whether or not UseBasePoint
    /// is on.
    /// </summary>
    public Geometry.Point3d BasePoint
    {
        get
        {
            return mBasePoint;
        }
        set
        {
        throwIfReadOnly();
            mBasePoint = value;
        }
    }

    /// <summary>
    /// Write-only: the double is boxed and stored as the shared default, which also makes
    /// UseDefaultValue read true.
    /// </summary>
    public double DefaultValue
    {
      set
      {
        DefaultValueWorker = value;
      }
    }

    /// <summary>
    /// Kept in its own field, not in the flag word, so InitGetFlags does not affect it.
    /// </summary>
    public bool UseAngleBase
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return mUseAngleBase;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        throwIfReadOnly();
        mUseAngleBase = value;
        }
  }

    public bool UseBasePoint
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return m_useBasePoint;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        throwIfReadOnly();
        m_useBasePoint = value;
        }
    }

    public bool UseDashedLine
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.UseDashedLine;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.UseDashedLine = value;
        }
    }

    public bool UseDefaultValue
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.UseDefaultValue;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.UseDefaultValue = value;
        }
    }

    private Geometry.Point3d mBasePoint;
    private bool mUseAngleBase;
    private bool m_useBasePoint;
  }

  public partial class PromptCornerOptions : PromptEditorOptions
  {
    /// <summary>
    /// Unlike the other options, a corner prompt takes its base point at construction.
    /// </summary>
    public PromptCornerOptions( string messageAndKeywords, string globalKeywords, Geometry.Point3d basePoint )
      :base(messageAndKeywords, globalKeywords)
    {
      mBasePoint = basePoint;
    }
    public PromptCornerOptions( string message, Geometry.Point3d basePoint )
      :base(message)
    {
      mBasePoint = basePoint;
    }

    public bool AllowArbitraryInput
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.AllowArbitraryInput;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.AllowArbitraryInput = value;
        }
  }

    public bool AllowNone
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.AllowNone;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.AllowNone = value;
        }
    }

    public bool LimitsChecked
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.LimitsChecked;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.LimitsChecked = value;
        }
    }

    public bool UseDashedLine
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.UseDashedLine;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.UseDashedLine = value;
        }
    }

    /// <summary>
    /// Replacing the base point after construction goes through the read-only check.
    /// </summary>
    public Geometry.Point3d BasePoint
    {
        get
        {
            return mBasePoint;
        }
        set
        {
        throwIfReadOnly();
            mBasePoint = value;
        }
    }

    private Geometry.Point3d mBasePoint;
  }

  public sealed partial class PromptDistanceOptions : PromptNumericalOptions
  {
    /// <summary>
    /// Distance options add a base point, a write-only double default and the Only2d bit to the
    /// numeric flags.
    /// </summary>
    public PromptDistanceOptions( string messageAndKeywords, string globalKeywords )
      :base(messageAndKeywords, globalKeywords)
    {}
    public PromptDistanceOptions( string message )
      :base(message)
    {}

    public Geometry.Point3d BasePoint
    {
        get
        {
            return mBasePoint;
        }
        set
        {
        throwIfReadOnly();
            mBasePoint = value;
        }
    }

    public double DefaultValue
    {
      set
      {
        base.DefaultValueWorker = value;
      }
    }

    public bool Only2d
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.Only2d;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.Only2d = value;
        }
  }

    /// <summary>
    /// Stored in its own field, separate from the flag word and from BasePoint.
    /// </summary>
    public bool UseBasePoint
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return mWithBasePoint;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
            mWithBasePoint = value;
        }
    }

    public bool UseDashedLine
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.UseDashedLine;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.UseDashedLine = value;
        }
    }

    private Geometry.Point3d mBasePoint;
    private bool mWithBasePoint;
  }

  public sealed unsafe partial class PromptDoubleOptions : PromptNumericalOptions
  {
    /// <summary>
    /// A null default pointer means no default; otherwise the pointed-to double is read once and
    /// boxed.
    /// </summary>
    internal PromptDoubleOptions( double* dfault, char* promptString, int initGetFlags, char* pKeywords )
      : base( promptString, initGetFlags, pKeywords, dfault != null ? (object)*dfault : null )
    {
    }
      
    public PromptDoubleOptions( string messageAndKeywords, string globalKeywords )
      : base( messageAndKeywords, globalKeywords )
    { }

    public PromptDoubleOptions( string message )
      : base( message )
    { }

    /// <summary>
    /// Stores the double as the shared default object, which FormatPrompt then shows in angle
    /// brackets.
    /// </summary>
    public double DefaultValue
    {
      set
      {
        base.DefaultValueWorker = value;
      }
    }
  }

  public sealed partial class PromptDragOptions : PromptEditorOptions
  {
    /// <summary>
    /// Both constructors run the base initialisation first and then require a non-null selection
    /// and callback.
    /// </summary>
    public PromptDragOptions( SelectionSet selection, string messageAndKeywords, string globalKeywords, DragCallback callback )
      : base( messageAndKeywords, globalKeywords )
    {
      CommonInit( selection, callback );
    }
    public PromptDragOptions( SelectionSet selection, string message, DragCallback callback )
      : base( message )
    {
      CommonInit( selection, callback );
    }

    /// <summary>
    /// Throws ArgumentNullException naming the missing argument; the base constructor has already
    /// run by then.
    /// </summary>
    private void CommonInit( SelectionSet selection, DragCallback callback )
    {
      if ( selection == null )
        throw new ArgumentNullException( "selection" );

      if ( callback == null )
        throw new ArgumentNullException( "callback" );

      m_selection = selection;
      mSamplerCB = callback;
    }

    // Properties
    public bool AllowArbitraryInput
    {
        [return: MarshalAs( UnmanagedType.U1 )]
        get
        {
        return base.AllowArbitraryInput;
        }
        [param: MarshalAs( UnmanagedType.U1 )]
        set
        {
        base.AllowArbitraryInput = value;
        }
  }

    public bool AllowNone
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
        return base.AllowNone;
        }
        [param: MarshalAs(UnmanagedType.U1)]
        set
        {
        base.AllowNone = value;
        }
  }

    /// <summary>
    /// Replaces the callback given at construction; this setter does not check for read-only or
    /// null.
    /// </summary>
    public DragCallback Callback
    {
        get
        {
            return mSamplerCB;
        }
        set
        {
            mSamplerCB = value;
        }
    }

    public DragCursor Cursor
    {
        get
        {
            return m_cursor;
        }
        set
        {
            m_cursor = value;
        }
  }

    /// <summary>
    /// Read-only: the selection is fixed at construction.
    /// </summary>
    public SelectionSet Selection
    {
        get
        {
            return m_selection;
        }
    }

    /// <summary>
    /// Native-style sampler signature taking a point pointer and a matrix pointer and returning an
    /// int.
    /// </summary>
    private unsafe delegate int DragSamplerType( Geometry.Point3d* pt, Geometry.Matrix3d* mat );

    private DragCallback mSamplerCB;
    private DragCursor m_cursor;
    private SelectionSet m_selection;
  }
}
