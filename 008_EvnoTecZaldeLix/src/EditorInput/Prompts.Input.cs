/*
 * Builds the DoIt of each prompt options class on shared helpers in PromptEditorOptions. Every
 * DoIt formats its prompt, calls InitGet right before the input call, and reads any keyword with
 * InputOf straight after it, so getinput answers for that call. ApplyDefaults runs before the
 * result is built. The integer and entity prompts loop until an answer passes their checks. File
 * prompts skip initget and read the chosen names from a returned list. The internal constructors
 * taking native pointers copy a base point, or a default, only when the pointer is not null.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.EditorInput
{
    // Each options class runs its own prompt through the host's input API: initget arms the flags
    // and keywords, the input call answers 5100 (a value), 5000 (Enter), -5005 (a keyword, read
    // back with getinput), -5002 (cancel) or -5001 (error), ApplyDefaults turns Enter into the
    // default, and the result is built from the code.

    public abstract partial class PromptEditorOptions
    {
        /// <summary>With a default value or keyword, Enter is an answer, so the no-null flag is not passed on.</summary>
        private protected unsafe void InitGet()
        {
            // Bit 1 is cleared only when Enter has an answer; flags 5 with a default value are
            // passed as 4.
            int flags = this.UseDefaultValue || this.HasDefaultKeyword ? this.m_initGetFlags & ~1 : this.m_initGetFlags;
            fixed (char* keywords = this.Keywords.GetInterop())
                Module1.zcedInitGet(flags, keywords);
        }

        /// <summary>The keyword (global name) or arbitrary text of a keyword answer; null otherwise.</summary>
        private protected static unsafe string InputOf(int retcode)
        {
            if (retcode != -5005)
                return null;
            // The text is taken up to its first null character, so it depends on getinput writing
            // a terminated string within 512 characters.
            char* text = stackalloc char[512];
            Module1.zcedGetInput(text, 512);
            return new string(text);
        }

        private protected static ZcGePoint3d ToNative(Point3d p) => new ZcGePoint3d { x = p.X, y = p.Y, z = p.Z };

        private protected static unsafe void Print(string text)
        {
            // The newline ends the line, so the next prompt starts on a fresh one.
            fixed (char* t = text + Environment.NewLine)
                Module1.zcutPrintf(t);
        }
    }

    public partial class PromptCornerOptions
    {
        internal unsafe PromptCornerOptions(ZcGePoint3d* pointIn, char* promptString, int initGetFlags, char* pKeywords)
            : base(promptString, initGetFlags, pKeywords)
        {
            // A null pointer leaves the base point at its default value.
            if (pointIn != null)
                this.mBasePoint = new Point3d(pointIn->x, pointIn->y, pointIn->z);
        }

        protected internal override unsafe PromptResult DoIt()
        {
            // Unlike the point prompt, the corner call always gets a base point.
            ZcGePoint3d basePoint = ToNative(this.mBasePoint);
            // The host writes X, Y and Z here, and the result reads the three doubles back.
            double* point = stackalloc double[3];
            string message = this.FormatPrompt();
            this.InitGet();
            int retcode;
            fixed (char* prompt = message)
                retcode = Module1.zcedGetCorner(&basePoint, prompt, point);
            // The keyword is read before ApplyDefaults, so Enter can still be turned into the
            // default keyword.
            string keyword = InputOf(retcode);
            this.ApplyDefaults(&retcode, ref keyword);
            return new PromptPointResult(retcode, keyword, point);
        }
    }

    public partial class PromptPointOptions
    {
        /// <summary>
        /// Both constructors start from the origin as base point; m_useBasePoint decides whether it
        /// is used.
        /// </summary>
        public PromptPointOptions(string message) : base(message, new Point3d())
        {
        }

        public PromptPointOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords, new Point3d())
        {
        }

        /// <summary>With a base point the host draws a rubber band from it.</summary>
        protected internal override unsafe PromptResult DoIt()
        {
            ZcGePoint3d basePoint = ToNative(this.BasePoint);
            double* point = stackalloc double[3];
            string message = this.FormatPrompt();
            this.InitGet();
            int retcode;
            fixed (char* prompt = message)
                retcode = Module1.zcedGetPoint(this.m_useBasePoint ? &basePoint : null, prompt, point);
            string keyword = InputOf(retcode);
            this.ApplyDefaults(&retcode, ref keyword);
            return new PromptPointResult(retcode, keyword, point);
        }
    }

    public sealed partial class PromptAngleOptions
    {
        internal unsafe PromptAngleOptions(ZcGePoint3d* pointIn, char* promptString, int initGetFlags, char* pKeywords)
            : base(promptString, initGetFlags, pKeywords)
        {
            this.m_useBasePoint = pointIn != null;
            if (pointIn != null)
                this.mBasePoint = new Point3d(pointIn->x, pointIn->y, pointIn->z);
            // UseAngleBase starts on, so getangle is called unless it is switched off.
            this.mUseAngleBase = true;
        }

        /// <summary>Measured from the angle base, or from the X axis when UseAngleBase is off.</summary>
        protected internal override unsafe PromptResult DoIt()
        {
            ZcGePoint3d basePoint = ToNative(this.mBasePoint);
            double value = 0;
            string message = this.FormatPrompt();
            this.InitGet();
            int retcode;
            fixed (char* prompt = message)
                retcode = this.mUseAngleBase ? Module1.zcedGetAngle(this.m_useBasePoint ? &basePoint : null, prompt, &value)
                    : Module1.zcedGetOrient(this.m_useBasePoint ? &basePoint : null, prompt, &value);
            string keyword = InputOf(retcode);
            // The returned object replaces the value, so Enter with a default value yields that
            // default.
            value = (double)this.ApplyDefaults(&retcode, ref keyword, value);
            return new PromptDoubleResult(retcode, keyword, value);
        }
    }

    public sealed partial class PromptDistanceOptions
    {
        internal unsafe PromptDistanceOptions(ZcGePoint3d* pointIn, char* promptString, int initGetFlags, char* pKeywords)
            : base(promptString, initGetFlags, pKeywords)
        {
            // The base point is passed only when one came with the native call.
            this.mWithBasePoint = pointIn != null;
            if (pointIn != null)
                this.mBasePoint = new Point3d(pointIn->x, pointIn->y, pointIn->z);
        }

        protected internal override unsafe PromptResult DoIt()
        {
            ZcGePoint3d basePoint = ToNative(this.mBasePoint);
            double value = 0;
            string message = this.FormatPrompt();
            this.InitGet();
            int retcode;
            fixed (char* prompt = message)
                retcode = Module1.zcedGetDist(this.mWithBasePoint ? &basePoint : null, prompt, &value);
            string keyword = InputOf(retcode);
            value = (double)this.ApplyDefaults(&retcode, ref keyword, value);
            return new PromptDoubleResult(retcode, keyword, value);
        }
    }

    public sealed partial class PromptDoubleOptions
    {
        protected internal override unsafe PromptResult DoIt()
        {
            double value = 0;
            string message = this.FormatPrompt();
            this.InitGet();
            int retcode;
            fixed (char* prompt = message)
                retcode = Module1.zcedGetReal(prompt, &value);
            string keyword = InputOf(retcode);
            value = (double)this.ApplyDefaults(&retcode, ref keyword, value);
            return new PromptDoubleResult(retcode, keyword, value);
        }
    }

    public sealed partial class PromptIntegerOptions
    {
        internal unsafe PromptIntegerOptions(int* dfault, char* promptString, int initGetFlags, char* pKeywords)
            : base(promptString, initGetFlags, pKeywords, dfault != null ? (object)*dfault : null)
        {
            // The limits start at the full int range, so no number is refused until they are
            // narrowed.
            this.mIntLower = int.MinValue;
            this.mIntUpper = int.MaxValue;
        }

        /// <summary>A number outside the limits is refused and asked for again.</summary>
        protected internal override unsafe PromptResult DoIt()
        {
            string message = this.FormatPrompt();
            while (true)
            {
                // The value is reset on each pass, so a refused answer does not carry into the
                // next try.
                int value = 0;
                this.InitGet();
                int retcode;
                fixed (char* prompt = message)
                    retcode = Module1.zcedGetInt(prompt, &value);
                string keyword = InputOf(retcode);
                value = (int)this.ApplyDefaults(&retcode, ref keyword, value);
                // Only value answers are checked, after defaults have been applied. With limits 1
                // and 10, an answer of 12 prints "Requires an integer between 1 and 10." and asks
                // again.
                if (retcode == 5100 && (value < this.mIntLower || value > this.mIntUpper))
                {
                    Print(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Requires an integer between {0} and {1}.", this.mIntLower, this.mIntUpper));
                    continue;
                }
                return new PromptIntegerResult(retcode, keyword, value);
            }
        }
    }

    public sealed partial class PromptKeywordOptions
    {
        /// <summary>A keyword is this prompt's value, so a keyword answer (the default one too) is OK.</summary>
        protected internal override unsafe PromptResult DoIt()
        {
            char* text = stackalloc char[512];
            // The first character is cleared so that a call that writes nothing yields an empty
            // string.
            text[0] = '\0';
            string message = this.FormatPrompt();
            this.InitGet();
            int retcode;
            fixed (char* prompt = message)
                retcode = Module1.zcedGetKword(prompt, text, 512);
            // A listed keyword comes back in the buffer with 5100; other input comes back with
            // -5005 and is read with getinput.
            string keyword = retcode == 5100 ? new string(text) : InputOf(retcode);
            this.ApplyDefaults(&retcode, ref keyword);
            // This runs after ApplyDefaults, so a keyword from Enter is also reported as a value.
            if (retcode == -5005)
                retcode = 5100;
            return new PromptResult(retcode, keyword);
        }
    }

    public sealed partial class PromptStringOptions
    {
        /// <summary>An empty answer gives the default, else an empty text.</summary>
        protected internal override unsafe PromptResult DoIt()
        {
            char* text = stackalloc char[2048];
            text[0] = '\0';
            int retcode;
            fixed (char* prompt = this.FormatPrompt())
                retcode = Module1.zcedGetString(this.mAllowSpaces ? 1 : 0, prompt, text, 2048);
            string value = new string(text);
            // The typed text is both the keyword argument and the value, and ApplyDefaults may
            // replace it with the default.
            value = (string)this.ApplyDefaults(&retcode, ref value, value);
            // Enter counts as a valid answer here; the text stays empty if there is no default.
            if (retcode == 5000)
                retcode = 5100;
            return new PromptResult(retcode, value);
        }
    }

    public sealed partial class PromptEntityOptions
    {
        /// <summary>A pick of a class the options do not allow shows the reject message and asks again.</summary>
        protected internal override unsafe PromptResult DoIt()
        {
            string message = this.FormatPrompt();
            while (true)
            {
                ZcDbObjectId picked = default(ZcDbObjectId);
                ZcGePoint3d point = default(ZcGePoint3d);
                this.InitGet();
                int retcode;
                fixed (char* prompt = message)
                    retcode = Module1.zcedEntSel(prompt, &picked, &point);
                string keyword = InputOf(retcode);
                this.ApplyDefaults(&retcode, ref keyword);
                // Only a value answer carries an id; keyword, Enter and cancel answers get
                // ObjectId.Null.
                ObjectId id = retcode == 5100 ? new ObjectId(new IntPtr(picked.m_id)) : ObjectId.Null;
                if (retcode == 5100 && !this.IsAllowed(id))
                {
                    // The loop calls InitGet again, so flags and keywords are re-armed for every
                    // retry.
                    Print(this.mRejectMessage);
                    continue;
                }
                // The return code is cast straight to the status.
                return new PromptEntityResult((PromptStatus)retcode, keyword, id, new Point3d(point.x, point.y, point.z));
            }
        }

        private bool IsAllowed(ObjectId id)
        {
            // With no list, any class passes. Otherwise the first entry that matches wins: by
            // identical class when ExactMatch is set, by derivation when it is not.
            if (this.mAllowClasses == null || this.mAllowClasses.Count == 0)
                return true;
            RXClass picked = id.ObjectClass;
            foreach (AllowedClass allowed in this.mAllowClasses)
                if (allowed.ExactMatch ? picked == allowed.ClassToMatch : picked.IsDerivedFrom(allowed.ClassToMatch))
                    return true;
            return false;
        }
    }

    public sealed partial class PromptNestedEntityOptions
    {
        protected internal override unsafe PromptResult DoIt()
        {
            ZcDbObjectId picked = default(ZcDbObjectId);
            ZcGeMatrix3d xform = default(ZcGeMatrix3d);
            resbuf* containers = null;
            double* point = stackalloc double[3];
            // The non-interactive pick point goes into the same buffer the host writes the picked
            // point to, and the result reads it back after the call.
            point[0] = this.mNonIteractivePickPoint.X;
            point[1] = this.mNonIteractivePickPoint.Y;
            point[2] = this.mNonIteractivePickPoint.Z;
            string message = this.FormatPrompt();
            this.InitGet();
            int retcode;
            fixed (char* prompt = message)
                retcode = Module1.zcedNEntSelP(prompt, &picked, point, this.m_useNonInteractivePickPoint ? 1 : 0, &xform, &containers);
            string keyword = InputOf(retcode);
            this.ApplyDefaults(&retcode, ref keyword);
            // No container list gives an empty path; otherwise each entry's value becomes an
            // ObjectId.
            ObjectId[] path = containers == null ? new ObjectId[0]
                : ResultBuffer.Create(new IntPtr(containers), true).AsArray().Select(v => (ObjectId)v.Value).ToArray();
            // The 16 entries are copied in the order they are held natively.
            double[] entries = new double[16];
            for (int i = 0; i < 16; i++)
                entries[i] = xform.entry[i];
            return new PromptNestedEntityResult((PromptStatus)retcode, keyword, new ObjectId(new IntPtr(picked.m_id)),
                new Point3d(point[0], point[1], point[2]), new Matrix3d(entries), path);
        }
    }

    public sealed partial class PromptDragOptions
    {
        /// <summary>
        /// Drags the selection: the host calls the sampler with each point and the transform to
        /// fill, through a native entry that leads to the callback.
        /// </summary>
        protected internal override unsafe PromptResult DoIt()
        {
            DragSamplerType sampler = this.Sample;
            // The copied name is freed after the drag unless it is the selection's own set name,
            // which then stays owned by the set.
            ZdsName name = this.m_selection.GetZdsNameCopy();
            double* point = stackalloc double[3];
            string message = this.FormatPrompt();
            this.InitGet();
            int retcode;
            fixed (char* prompt = message)
                retcode = Module1.zcedDragGen(&name, prompt, (int)this.m_cursor, Marshal.GetFunctionPointerForDelegate(sampler), point);
            // This keeps the delegate reachable until the host can no longer call it through the
            // function pointer taken from it.
            GC.KeepAlive(sampler);
            if (!(this.m_selection is SelectionSetDelayMarshalled own && own.Name.name1 == name.name1))
                Module1.zcedSSFree(&name);
            string keyword = InputOf(retcode);
            this.ApplyDefaults(&retcode, ref keyword);
            return new PromptPointResult(retcode, keyword, point);
        }

        private unsafe int Sample(Point3d* pt, Matrix3d* mat)
        {
            // The host's matrix is passed by reference, so the callback writes the transform
            // straight into host memory; its status is returned as an int.
            return (int)this.mSamplerCB(*pt, ref *mat);
        }
    }

    public abstract partial class PromptFileOptions
    {
        /// <summary>
        /// Asks for a file: the dialog gets its caption, name, the descriptions and extensions of
        /// the filter side by side, the initial name and the flags; the host may take it on the
        /// command line with the message as prompt.
        /// </summary>
        internal unsafe PromptFileNameResult DoIt()
        {
            resbuf* names = null;
            // Directory and file name are joined as they are, with no separator added; an empty
            // result passes null, so there is no default name.
            string initial = (this.m_initialDirectory ?? "") + (this.m_initialFileName ?? "");
            int retcode;
            fixed (char* prompt = this.GetCommandLinePrompt(), caption = this.GetDialogCaption(), dflt = initial.Length > 0 ? initial : null,
                   descriptions = this.GetDescriptions(), extensions = this.GetExtensions(), dialog = this.GetDialogName())
                retcode = Module1.zcedGetFileNavDialog(prompt, caption, dflt, descriptions, extensions, dialog, this.mFileFlags, &names);
            // No list gives an empty array. The first name becomes the result's file name, which
            // is null when none was chosen.
            string[] files = names == null ? new string[0]
                : ResultBuffer.Create(new IntPtr(names), true).AsArray().Select(v => (string)v.Value).ToArray();
            // The read-only flag is always false here.
            return new PromptFileNameResult((PromptStatus)retcode, files.FirstOrDefault(), files, false);
        }
    }

    public partial class PromptFileNameResult
    {
        internal PromptFileNameResult(PromptStatus status, string fileName, string[] files, bool readOnly) : base(status, fileName)
        {
            this.m_files = files;
            this.m_readOnly = readOnly;
        }
    }
}
