using System;
using System.Globalization;
using System.Linq;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed partial class Editor
    {
        /// <summary>Native point filter, created on the first PointFilter subscription.</summary>
        unsafe private MgPointFilterImp* mPointFilter;

        /// <summary>Writes the formatted text on the command line.</summary>
        public unsafe void WriteMessage(string message, params object[] parameter)
        {
            string text = parameter == null || parameter.Length == 0 ? message : string.Format(CultureInfo.CurrentCulture, message, parameter);
            fixed (char* t = text)
                Module1.zcutPrintf(t);
        }

        /// <summary>Every prompt is run by its options, which call the host's input API.</summary>
        internal PromptResult DoPrompt(PromptOptions options)
        {
            return options.DoIt();
        }

        /// <summary>
        /// Unregisters one event bit; with the last one the native reactor is released, and the
        /// next subscription builds a new one.
        /// </summary>
        unsafe private void removeEventType(ulong flag)
        {
            if (this.mInputContextReactor != null && ManagedHeapTools.RemoveInputContextEventType(this.mInputContextReactor, flag))
            {
                this.mInputContextReactor = null;
            }
        }

        // ---- selection ----

        public PromptSelectionResult GetSelection(SelectionFilter filter)
        {
            return this.GetSelection(new PromptSelectionOptions(), filter);
        }

        /// <summary>The options of the selection prompt under way, whose text events the host's callbacks raise.</summary>
        private static PromptSelectionOptions s_selecting;

        /// <summary>
        /// The user selects; the options' messages replace the host's add and remove prompts, and
        /// their keywords are armed for it.
        /// </summary>
        public unsafe PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            string add = PromptSelectionOptions.NormalizeMessage(options.MessageForAdding);
            string remove = PromptSelectionOptions.NormalizeMessage(options.MessageForRemoval);
            string controls = options.GetControls() + (add != null || remove != null ? ":$" : "");
            s_selecting = options;
            Module1.zcedSSSetKwordCallbackPtr(&SelectionKeyword);
            Module1.zcedSSSetOtherCallbackPtr(&SelectionOther);
            fixed (char* addText = add, removeText = remove, keywords = options.Keywords.GetInterop())
            {
                Module1.zcedInitGet(0, keywords);
                char** prompts = stackalloc char*[2];
                prompts[0] = addText;
                prompts[1] = removeText;
                return this.Select(controls, prompts, null, filter);
            }
        }

        /// <summary>
        /// A typed keyword raises KeywordInput, other text UnknownInput; the objects the handler
        /// adds go back to the host as a list of entity names.
        /// </summary>
        private static unsafe resbuf* SelectionKeyword(char* text) => SelectionText(text, true);

        private static unsafe resbuf* SelectionOther(char* text) => SelectionText(text, false);

        private static unsafe resbuf* SelectionText(char* text, bool keyword)
        {
            SelectionTextInputEventArgs e = new SelectionTextInputEventArgs(text);
            s_selecting.FireTextInput(keyword, e);
            return (resbuf*)Marshaler.TypedValuesToResbuf((e.AddedObjects ?? new ObjectId[0]).Select(id => new TypedValue(5006, id)).ToArray());
        }

        public unsafe PromptSelectionResult SelectAll(SelectionFilter filter)
        {
            return this.Select("X", null, null, filter);
        }

        public unsafe PromptSelectionResult SelectWindow(Point3d pt1, Point3d pt2, SelectionFilter filter)
        {
            return this.SelectBetween("W", pt1, pt2, filter);
        }

        public unsafe PromptSelectionResult SelectCrossingWindow(Point3d pt1, Point3d pt2, SelectionFilter filter, bool forceSubEntitySelection)
        {
            return this.SelectBetween("C", pt1, pt2, filter);
        }

        public PromptSelectionResult SelectFence(Point3dCollection fence, SelectionFilter filter)
        {
            return this.SelectThrough("F", fence, filter);
        }

        public PromptSelectionResult SelectWindowPolygon(Point3dCollection polygon, SelectionFilter filter)
        {
            return this.SelectThrough("WP", polygon, filter);
        }

        public PromptSelectionResult SelectCrossingPolygon(Point3dCollection polygon, SelectionFilter filter)
        {
            return this.SelectThrough("CP", polygon, filter);
        }

        private unsafe PromptSelectionResult SelectBetween(string mode, Point3d pt1, Point3d pt2, SelectionFilter filter)
        {
            double* corners = stackalloc double[6];
            corners[0] = pt1.X; corners[1] = pt1.Y; corners[2] = pt1.Z;
            corners[3] = pt2.X; corners[4] = pt2.Y; corners[5] = pt2.Z;
            return this.Select(mode, corners, corners + 3, filter);
        }

        private unsafe PromptSelectionResult SelectThrough(string mode, Point3dCollection points, SelectionFilter filter)
        {
            IntPtr list = Marshaler.TypedValuesToResbuf(points.Select(p => new TypedValue(5009, p)).ToArray());
            try
            {
                return this.Select(mode, list.ToPointer(), null, filter);
            }
            finally
            {
                Marshaler.FreeResbuf(list);
            }
        }

        /// <summary>Runs the host's ssget; the set it names becomes the result's selection.</summary>
        private unsafe PromptSelectionResult Select(string mode, void* pt1, void* pt2, SelectionFilter filter)
        {
            TypedValue[] values = filter?.GetFilter();
            IntPtr rules = values == null ? IntPtr.Zero : Marshaler.TypedValuesToResbuf(values);
            ZdsName name = default(ZdsName);
            int retcode;
            try
            {
                fixed (char* m = mode)
                    retcode = Module1.zcedSSGet(m, pt1, pt2, (resbuf*)rules, &name);
            }
            finally
            {
                if (rules != IntPtr.Zero)
                    Marshaler.FreeResbuf(rules);
            }
            return new PromptSelectionResult(retcode, (SSet*)&name);
        }

        /// <summary>Makes the set the implied (pickfirst) selection; null clears it.</summary>
        public unsafe void SetImpliedSelection(SelectionSet selectionSet)
        {
            if (selectionSet == null)
            {
                Module1.zcedSSSetFirst(null);
                return;
            }
            ZdsName name = selectionSet.GetZdsNameCopy();
            Module1.zcedSSSetFirst(&name);
            if (!(selectionSet is SelectionSetDelayMarshalled own && own.Name.name1 == name.name1))
                Module1.zcedSSFree(&name);
        }

        // ---- UCS, boundaries, jigs ----

        /// <summary>The current UCS as the matrix from UCS to world coordinates.</summary>
        public unsafe Matrix3d CurrentUserCoordinateSystem
        {
            get
            {
                ZcGeMatrix3d ucs;
                if (Module1.zcedGetCurrentUCS(&ucs) != 5100)
                    return Matrix3d.Identity;
                double[] entries = new double[16];
                for (int i = 0; i < 16; i++)
                    entries[i] = ucs.entry[i];
                return new Matrix3d(entries);
            }
            set
            {
                double[] entries = value.ToArray();
                ZcGeMatrix3d ucs;
                for (int i = 0; i < 16; i++)
                    ucs.entry[i] = entries[i];
                Interop.CheckZds(Module1.zcedSetCurrentUCS(&ucs));
            }
        }

        /// <summary>The new curves that bound the area around the point; empty when none does.</summary>
        public unsafe DBObjectCollection TraceBoundary(Point3d seedPoint, bool detectIslands)
        {
            ZcGePoint3d seed = new ZcGePoint3d { x = seedPoint.X, y = seedPoint.Y, z = seedPoint.Z };
            int count = 0;
            void** found = Module1.zcedTraceBoundary(&seed, detectIslands, &count);
            DBObjectCollection result = new DBObjectCollection();
            for (int i = 0; i < count; i++)
                result.Add((DBObject)RXObject.Create(new IntPtr(found[i]), true));
            Module1.delete(found);
            return result;
        }

        /// <summary>Drags a jig; the result is that of the jig's last acquired input.</summary>
        public unsafe PromptResult Drag(Jig jig)
        {
            Module1.zcedJigDrag(jig.GetImpObj());
            return jig.Prompts.Result ?? new PromptResult(PromptStatus.Cancel, null);
        }
    }
}
