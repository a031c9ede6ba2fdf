/*
 * Moves selection sets between managed and host form. GetZdsName builds a host set from a set's
 * ids. SelectionSetDelayMarshalled holds either an id array or a host set name, and reads ids and
 * per-object selection details from the host only on first request, then caches them. A name whose
 * first word is zero marks a set with no host side; Describe, DestroyNative and DisposeImpl all
 * test for it. Selection prompt options become a control string for the host, and jig prompts pin
 * their text for the host's acquire calls, then let the options turn the drag status into the
 * result.
 */
using System;
using System.Collections;
using System.Linq;
using System.Text;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public abstract partial class SelectionSet
    {
        /// <summary>A new native set that holds this set's objects; the caller frees it.</summary>
        internal virtual unsafe ZdsName GetZdsName()
        {
            ZdsName name = default(ZdsName);
            // With no object and no source set, this call starts an empty set in name. Each later
            // call names that same set as both source and result, so ids are appended in place and
            // name ends up holding all of them.
            Module1.zcedSSAdd(null, null, &name);
            // GetObjectIds may read the ids from the host first, as SelectionSetDelayMarshalled
            // does for a host-named set.
            foreach (ObjectId id in this.GetObjectIds())
            {
                // The id's handle goes over as its 32-bit value, the type m_id holds.
                ZcDbObjectId nativeId = new ZcDbObjectId { m_id = id.OldIdPtr.ToInt32() };
                Module1.zcedSSAdd(&nativeId, &name, &name);
            }
            return name;
        }
    }

    /// <summary>
    /// A set made from ids, or one the host named: its ids and how each object was selected are
    /// read from the host when first asked for.
    /// </summary>
    public sealed partial class SelectionSetDelayMarshalled
    {
        /// <summary>
        /// Built from ids, the set has no host name: mZdsName stays zero. Describe reads that as a
        /// non-graphical selection, and DestroyNative frees nothing for it.
        /// </summary>
        internal SelectionSetDelayMarshalled(ObjectId[] ids)
        {
            this.mObjIds = ids;
            this.mLenght = ids.Length;
        }

        /// <summary>
        /// A null native array becomes an empty id array, so the set has length 0.
        /// </summary>
        internal unsafe SelectionSetDelayMarshalled(NativeObjectIdArray* ids) : this(Module1.ObjectIdArrayToManaged(ids))
        {
        }

        internal unsafe SelectionSetDelayMarshalled(int* adsName)
        {
            // The 16-byte name is copied into the field, so the pointer's memory can change
            // afterwards; this instance now frees that host set in DestroyNative.
            this.mZdsName = *(ZdsName*)adsName;
            int length = 0;
            // fixed pins mZdsName, a field of this heap object, so the host can write through its
            // address without the GC moving it.
            fixed (ZdsName* name = &this.mZdsName)
                Module1.zcedSSLength(name, &length);
            // Only the count is read now; the ids wait for GetObjectIds.
            this.mLenght = length;
        }

        public sealed override unsafe ObjectId[] GetObjectIds()
        {
            // mObjIds doubles as the cache flag: it is null only for a host-named set whose ids
            // have not been read yet.
            if (this.mObjIds == null)
            {
                // For a host set of 3 objects, zcedSSName is asked for indexes 0, 1 and 2 in
                // order, and the array is filled in that order.
                ObjectId[] ids = new ObjectId[this.mLenght];
                fixed (ZdsName* name = &this.mZdsName)
                    for (int i = 0; i < ids.Length; i++)
                    {
                        ZcDbObjectId id = default(ZcDbObjectId);
                        Module1.zcedSSName(name, i, &id);
                        ids[i] = new ObjectId(new IntPtr(id.m_id));
                    }
                // From now on the cached array itself is returned, so every caller shares it and a
                // change by one is seen by all.
                this.mObjIds = ids;
            }
            return this.mObjIds;
        }

        public sealed override SelectedObject this[int index]
        {
            get
            {
                // The first access describes every member, one host query each, and keeps the
                // list; later reads are plain lookups.
                if (this.mArrList == null)
                {
                    ArrayList list = new ArrayList();
                    for (int i = 0; i < this.mLenght; i++)
                        list.Add(this.Describe(i));
                    this.mArrList = list;
                }
                // An index below 0, or at or past the length, makes ArrayList throw
                // ArgumentOutOfRangeException.
                return (SelectedObject)this.mArrList[index];
            }
        }

        /// <summary>
        /// The host tells the method, id, marker and the points that hit the object: the pick
        /// point, the window's corners or where a fence crossed it.
        /// </summary>
        private unsafe SelectedObject Describe(int index)
        {
            // A zero first word means the set came from ids, so there is no host detail to ask for
            // and the marker is zero.
            if (this.mZdsName.name1 == 0)
                return new SelectedObject(this.GetObjectIds()[index], SelectionMethod.NonGraphical, IntPtr.Zero);
            resbuf* details = null;
            // zcedSSNameX fills a result-buffer chain for the member at index; it is turned into a
            // TypedValue array below.
            fixed (ZdsName* name = &this.mZdsName)
                Module1.zcedSSNameX(&details, name, index);
            TypedValue[] values = ResultBuffer.Create(new IntPtr(details), true).AsArray();
            // The chain's first three values are the method code, the object id and the marker;
            // everything after them is a point.
            SelectionMethod method = (SelectionMethod)Convert.ToInt32(values[0].Value);
            ObjectId id = (ObjectId)values[1].Value;
            IntPtr marker = new IntPtr(Convert.ToInt32(values[2].Value));
            // Each remaining value is read as a Point3d and wrapped as an infinite line through it
            // along (0,0,-1). A window hit with four corner points gives 7 values and 4
            // descriptors.
            PickPointDescriptor[] points = values.Skip(3)
                .Select(v => new PickPointDescriptor(PickPointKind.InfiniteLine, (Point3d)v.Value, new Vector3d(0, 0, -1))).ToArray();
            switch (method)
            {
                case SelectionMethod.PickPoint:
                    // A pick keeps only its first point; with no points it gets the default
                    // descriptor.
                    return new PickPointSelectedObject(id, method, marker, points.FirstOrDefault());
                case SelectionMethod.Window:
                case SelectionMethod.Crossing:
                    CrossingOrWindowSelectedObject enclosed = new CrossingOrWindowSelectedObject(id, method, marker);
                    // Window and crossing hits get every point through SetPickPoints rather than
                    // the constructor.
                    enclosed.SetPickPoints(points);
                    return enclosed;
                case SelectionMethod.Fence:
                    return new FenceSelectedObject(id, method, marker, points);
            }
            // Any other method keeps the id and marker but drops the points.
            return new SelectedObject(id, method, marker);
        }

        /// <summary>The native set goes with the managed one.</summary>
        private unsafe void DestroyNative()
        {
            // The host set is freed once only. Clearing the name afterwards makes a second call do
            // nothing and makes Describe treat the set as hostless.
            if (this.mZdsName.name1 != 0)
            {
                fixed (ZdsName* name = &this.mZdsName)
                    Module1.zcedSSFree(name);
                this.mZdsName = default(ZdsName);
            }
        }
    }

    public sealed partial class DisposableSelectionSet
    {
        private unsafe void DisposeImpl()
        {
            // Same rule as DestroyNative: only a named set is freed, and the name is cleared so a
            // repeated dispose does nothing.
            if (this.mZdsName.name1 != 0)
            {
                fixed (ZdsName* name = &this.mZdsName)
                    Module1.zcedSSFree(name);
                this.mZdsName = default(ZdsName);
            }
        }
    }

    public sealed partial class PromptSelectionOptions
    {
        /// <summary>The host's selection controls for these options (":S" single, ":D" duplicates, ...).</summary>
        internal string GetControls()
        {
            // Codes are added in a fixed order, whatever order the options were set in. With
            // duplicates and single-only set the result is ":D:S"; with nothing set it is empty.
            StringBuilder controls = new StringBuilder();
            if (this.mbAllowDuplic) controls.Append(":D");
            if (this.mbSnglPickSpc) controls.Append(":A");
            if (this.mbAllInAperture) controls.Append(":E");
            if (this.mbPreOptDetails) controls.Append(":N");
            if (this.mbSnglOnly) controls.Append(":S");
            if (this.mbAllowSubSel) controls.Append(":U");
            if (this.mbForceSubSel) controls.Append(":V");
            if (this.mbRjctObjOnLckedLayers) controls.Append(":L");
            if (this.mbRejObjFromNonCurSpace) controls.Append(":C");
            if (this.mbRjctPspViewport) controls.Append(":P");
            // ":?" depends on a subscriber to the unknown-input event, not on a flag, so adding a
            // handler changes the controls.
            if (this.mUnknownSelTxtInputEvent != null) controls.Append(":?");
            return controls.ToString();
        }

        /// <summary>Raises KeywordInput for a typed keyword, UnknownInput for other text.</summary>
        internal void FireTextInput(bool keyword, SelectionTextInputEventArgs e)
        {
            (keyword ? this.mSelTxtInputEvent : this.mUnknownSelTxtInputEvent)?.Invoke(this, e);
        }
    }

    public sealed partial class JigPrompts
    {
        public unsafe PromptDoubleResult AcquireAngle(JigPromptAngleOptions options)
        {
            // The base point is copied every time but passed only when UseBasePoint is set;
            // otherwise the host gets null.
            ZcGePoint3d basePoint = new ZcGePoint3d { x = options.BasePoint.X, y = options.BasePoint.Y, z = options.BasePoint.Z };
            // value starts at 0, so if the host writes nothing the result carries 0.
            double value = 0;
            int status;
            // fixed pins the prompt text and the keyword string only for the host call, so neither
            // pointer may be kept past it.
            fixed (char* prompt = options.FormatPrompt(), keywords = options.Keywords.GetInterop())
                status = Module1.zcedJigAcquireAngle(prompt, (int)options.UserInputControls, keywords, options.UseBasePoint ? &basePoint : null, &value);
            // The result starts as OK; Done lets the options set the real status from the drag
            // status.
            return this.Done(options, status, new PromptDoubleResult(PromptStatus.OK, null, value));
        }

        public unsafe PromptDoubleResult AcquireDistance(JigPromptDistanceOptions options)
        {
            ZcGePoint3d basePoint = new ZcGePoint3d { x = options.BasePoint.X, y = options.BasePoint.Y, z = options.BasePoint.Z };
            double value = 0;
            int status;
            fixed (char* prompt = options.FormatPrompt(), keywords = options.Keywords.GetInterop())
                status = Module1.zcedJigAcquireDist(prompt, (int)options.UserInputControls, keywords, options.UseBasePoint ? &basePoint : null, &value);
            return this.Done(options, status, new PromptDoubleResult(PromptStatus.OK, null, value));
        }

        public unsafe PromptPointResult AcquirePoint(JigPromptPointOptions options)
        {
            ZcGePoint3d basePoint = new ZcGePoint3d { x = options.BasePoint.X, y = options.BasePoint.Y, z = options.BasePoint.Z };
            // Three doubles on the stack, zeroed so an untouched buffer gives the origin.
            double* point = stackalloc double[3];
            point[0] = point[1] = point[2] = 0;
            int status;
            fixed (char* prompt = options.FormatPrompt(), keywords = options.Keywords.GetInterop())
                status = Module1.zcedJigAcquirePoint(prompt, (int)options.UserInputControls, keywords, options.UseBasePoint ? &basePoint : null, point);
            return this.Done(options, status, new PromptPointResult(PromptStatus.OK, null, new Point3d(point[0], point[1], point[2])));
        }

        public unsafe PromptResult AcquireString(JigPromptStringOptions options)
        {
            // Holds 2048 characters, the same size passed to the host; the leading terminator
            // gives an empty string if the host writes nothing.
            char* text = stackalloc char[2048];
            text[0] = '\0';
            int status;
            fixed (char* prompt = options.FormatPrompt(), keywords = options.Keywords.GetInterop())
                status = Module1.zcedJigAcquireString(prompt, (int)options.UserInputControls, keywords, text, 2048);
            // new string copies up to the first terminator, so the text ends there even if the
            // buffer holds more.
            return this.Done(options, status, new PromptResult(PromptStatus.OK, new string(text)));
        }

        /// <summary>Keeps the drag status for the jig and turns it into the result's status.</summary>
        private T Done<T>(JigPromptOptions options, int status, T result) where T : PromptResult
        {
            // The raw status is cast to DragStatus and kept in mStatus, and CalculateResult
            // adjusts the result from it. mPromptRet then holds the same result object that is
            // returned.
            this.mStatus = (ZcEdJig.DragStatus)status;
            options.CalculateResult(this.mStatus, result);
            this.mPromptRet = result;
            return result;
        }
    }
}
