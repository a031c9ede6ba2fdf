/*
 * Value types describing what an editor selection picked: whole objects by id, or sub-entities by
 * full path, each with a selection method and a graphics-system marker, plus pick point
 * descriptors for window and crossing selections. SelectedObject can hold an array of
 * SelectedSubObject entries when built for sub-entity selection, and it can turn itself into a
 * list of typed values that the runtime marshaler converts into a native result buffer. The
 * crossing/window subclasses add pick point arrays, which are set internally after construction
 * and appended to their string form. PickPointDescriptor compares its kind exactly and its point
 * and direction within a geometric tolerance.
 */
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.DatabaseServices;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public class ConstraintUtilities
    {
    }

    //----------------------------------------------------------
    public class SelectedSubObject
    {
        private SelectionDetails mDetails;
        /// <summary>
        /// Stored as IntPtr; the int constructor and the GraphicsSystemMarker property convert to
        /// and from this one field.
        /// </summary>
        private IntPtr mGsMarker;
        private SelectionMethod mSelMethod;
        private FullSubentityPath mSubEntityPath;

        public SelectedSubObject(FullSubentityPath path, SelectionMethod method, IntPtr gsMarker) {
            mSubEntityPath = path;
            mSelMethod = method;
            mGsMarker = gsMarker;
        }
        /// <summary>
        /// Kept for callers passing an int marker; it wraps the value in an IntPtr, so both
        /// constructors fill the same field type.
        /// </summary>
        [Obsolete("Use overload taking System::IntPtr instead.")]
        public SelectedSubObject(FullSubentityPath path, SelectionMethod method, int gsMarker) {
            mSubEntityPath = path;
            mSelMethod = method;
            mGsMarker = new IntPtr(gsMarker);
        }

        internal unsafe resbuf * GetResbuf() {
            return null;
        }

        /// <summary>
        /// Prints path, selection method, marker narrowed to int and details as four
        /// comma-separated values in parentheses; a null provider formats with the current culture.
        /// </summary>
        public string ToString(System.IFormatProvider provider) {
            return string.Format(provider, "({0},{1},{2},{3})", mSubEntityPath, mSelMethod, (int)mGsMarker, mDetails);
        }
        /// <summary>
        /// Delegates to the provider overload with null, giving current-culture formatting.
        /// </summary>
        public override string ToString() {
            return ToString(null) ;
        }

        public FullSubentityPath FullSubentityPath { 
            get {
                return mSubEntityPath;
            }
        }

        /// <summary>
        /// Narrows the stored pointer to int; GraphicsSystemMarkerPtr returns the full value.
        /// </summary>
        [Obsolete("Use GraphicsSystemMarkerPtr instead.")]
        public int GraphicsSystemMarker { 
            get {
                return (int)mGsMarker;
            }
        }
        public IntPtr GraphicsSystemMarkerPtr { 
            get {
                return mGsMarker;
            }
        }
        public SelectionDetails OptionalDetails { 
            get {
                return mDetails;
            }
        }
        public SelectionMethod SelectionMethod { 
            get {
                return mSelMethod;
            }
        }
    }  // end class SelectedSubObject

    //------------------------------------------------------------------------
    public class SelectedObject
    {
        private SelectionDetails selDetl;
        private IntPtr mGraphicsSystemMarker;
        private ObjectId mObjId;
        private SelectionMethod mSelMethod;
        /// <summary>
        /// Set only by the sub-entity constructor; the other constructors leave it null, which
        /// GetSubentities returns and ToString skips.
        /// </summary>
        private SelectedSubObject[] mSelSubObjs;

        /// <summary>
        /// Whole-object selection; the sub-object array stays null.
        /// </summary>
        public SelectedObject(ObjectId id, SelectionMethod method, IntPtr gsMarker ) {
            mObjId = id;
            mSelMethod = method;
            mGraphicsSystemMarker = gsMarker;
        }
        /// <summary>
        /// Obsolete int form; the marker is wrapped in an IntPtr, so it behaves like the IntPtr
        /// constructor.
        /// </summary>
        [Obsolete("Use overload taking System::IntPtr instead.")]
        public SelectedObject(ObjectId id, SelectionMethod method, int gsMarker) {
            mObjId = id;
            mSelMethod = method;
            mGraphicsSystemMarker = new IntPtr(gsMarker);
        }
        /// <summary>
        /// Sub-entity selection: the method is fixed to SubEntity, the marker keeps its default
        /// IntPtr.Zero, and the array reference is stored as given rather than copied.
        /// </summary>
        public SelectedObject(ObjectId id, SelectedSubObject[] subSelections) {
            mObjId = id;
            mSelMethod = SelectionMethod.SubEntity;
            mSelSubObjs = subSelections;
        }
        /// <summary>
        /// Builds the typed value list, converts it to an array and hands it to the runtime
        /// marshaler, returning the native buffer it produced as a raw pointer.
        /// </summary>
        internal unsafe resbuf * GetBuffer() {
            return (resbuf*)Runtime.Marshaler.TypedValuesToResbuf(GetTpVals().ToArray()).ToPointer();
        }
        /// <summary>
        /// Produces five typed values in this order: list begin, the selection method as Int16, the
        /// object id, the marker, and list end, so one selection is written as a single nested
        /// list.
        /// </summary>
        internal System.Collections.Generic.List<EvnoTec.ZaldeLix.DatabaseServices.TypedValue> GetTpVals() {
           	// Set to 1 when the selection is nongraphical and 0 otherwise; it is only read by the
           	// debug assertion below.
           	byte bNonGraphicalSel = (byte)((mSelMethod==SelectionMethod.NonGraphical)?1:0);

            // In debug builds any other selection method trips this assertion; release builds
            // carry on and serialize regardless.
            System.Diagnostics.Debug.Assert(bNonGraphicalSel!=0, "Only nongraphical selection is supported.");

            List<EvnoTec.ZaldeLix.DatabaseServices.TypedValue> tpValList = new List<EvnoTec.ZaldeLix.DatabaseServices.TypedValue>();

           	// is selection obj for nested entities

            EvnoTec.ZaldeLix.DatabaseServices.TypedValue nestedEntityBegin  = new EvnoTec.ZaldeLix.DatabaseServices.TypedValue( (int)
                                            EvnoTec.ZaldeLix.Runtime.LispDataType.ListBegin, null );
            tpValList.Add(nestedEntityBegin);

            // selection method
            EvnoTec.ZaldeLix.DatabaseServices.TypedValue typeEnum = new EvnoTec.ZaldeLix.DatabaseServices.TypedValue( (int)EvnoTec.ZaldeLix.Runtime.LispDataType.Int16, 
                                        (System.Int16)mSelMethod );
            tpValList.Add(typeEnum);
    	
            // objid
            EvnoTec.ZaldeLix.DatabaseServices.TypedValue objId = new EvnoTec.ZaldeLix.DatabaseServices.TypedValue( (int)EvnoTec.ZaldeLix.Runtime.LispDataType.ObjectId, 
                                        mObjId );

            tpValList.Add(objId);

            // GraphicsSystemMarker is kind of int value

            int gsMarkedValue = (int)mGraphicsSystemMarker;
            // Markers below 32767 are written as Int16 and larger ones as Int32; for example,
            // marker 100 becomes Int16 100, while 40000 becomes Int32 40000.
            if (gsMarkedValue < 32767) {
                EvnoTec.ZaldeLix.DatabaseServices.TypedValue gsIntValue = new EvnoTec.ZaldeLix.DatabaseServices.TypedValue((int)
                                            EvnoTec.ZaldeLix.Runtime.LispDataType.Int16, (System.Int16) 
                                            gsMarkedValue);
                tpValList.Add(gsIntValue);
            }
            else {
                EvnoTec.ZaldeLix.DatabaseServices.TypedValue gsEntValue= new EvnoTec.ZaldeLix.DatabaseServices.TypedValue( (int)
                                            EvnoTec.ZaldeLix.Runtime.LispDataType.Int32, (System.Int32) gsMarkedValue);
                tpValList.Add(gsEntValue);
            }

            // is selection obj for nested entities
            EvnoTec.ZaldeLix.DatabaseServices.TypedValue nestedEntityEnd    = new EvnoTec.ZaldeLix.DatabaseServices.TypedValue( (int)
                                            EvnoTec.ZaldeLix.Runtime.LispDataType.ListEnd, null );
            tpValList.Add(nestedEntityEnd);

            return tpValList;
        }
        /// <summary>
        /// Returns the stored array itself, or null when the object was not built for sub-entity
        /// selection.
        /// </summary>
        public SelectedSubObject[] GetSubentities() {
            return mSelSubObjs;
        }
        /// <summary>
        /// Leaves the opening parenthesis unclosed so each sub-object can follow after a comma; a
        /// null entry still adds its comma, so two subs with the second null end in ",(...),)".
        /// </summary>
        public string ToString(System.IFormatProvider provider) {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.Append(string.Format(provider, "({0},{1},{2},{3}", mObjId, mSelMethod, (int)mGraphicsSystemMarker, selDetl));

            SelectedSubObject [] subSels = mSelSubObjs;
            if (subSels != null) {
                for (int i=0; i<subSels.Length; ++i) {
                    sb.Append(",");
                    if (subSels[i]!=null)
                        sb.Append(subSels[i].ToString(provider));
                }
            }
            // Closes the parenthesis opened by the format string above.
            sb.Append(")");
            return sb.ToString();
        }
        public override string ToString() {
            return ToString(null);
        }
        /// <summary>
        /// Narrows the stored pointer to int; GraphicsSystemMarkerPtr returns it unchanged.
        /// </summary>
        [Obsolete("Use GraphicsSystemMarkerPtr instead.")]
        public int GraphicsSystemMarker { 
            get {
                return (int)mGraphicsSystemMarker;
            }
        }
        public IntPtr GraphicsSystemMarkerPtr { 
            get {
                return mGraphicsSystemMarker;
            }
        }
        public ObjectId ObjectId { 
            get {
                return mObjId;
            }
        }
        public SelectionMethod SelectionMethod { 
            get {
                return mSelMethod;
            }
        }
        public SelectionDetails OptionalDetails { 
            get {
                return selDetl;
            }
            // The internal setter means only code in this assembly can attach details after
            // construction.
            internal set {
                selDetl = value;
            }
        }
    }  // end class SelectedObject
    //---------------------------------------------------------------

    
    
    public struct PickPointDescriptor {
        /// <summary>
        /// Kind, a point on the pick line and the line's direction; none has a setter, so they stay
        /// fixed after construction.
        /// </summary>
        private PickPointKind mPickPtKind;
        private EvnoTec.ZaldeLix.Geometry.Point3d mPt;
        private EvnoTec.ZaldeLix.Geometry.Vector3d oDirc;

        public PickPointDescriptor(PickPointKind kind, EvnoTec.ZaldeLix.Geometry.Point3d pointOnLine, EvnoTec.ZaldeLix.Geometry.Vector3d direction)
        {
            mPickPtKind = kind;
            mPt = pointOnLine;
            oDirc = direction;
        }

        public override string ToString()
        {
            return ToString(null);
        }

        public string ToString(System.IFormatProvider provider)
        {
            return string.Format(provider, "({0},{1},{2})", mPickPtKind, mPt, oDirc);
        }

        /// <summary>
        /// Kind must match exactly; direction and then point are compared within the given
        /// tolerance, and evaluation stops at the first mismatch.
        /// </summary>
        public bool IsEqualTo(PickPointDescriptor a, EvnoTec.ZaldeLix.Geometry.Tolerance tolerance)
        {
            return ((mPickPtKind == a.mPickPtKind)
                    && oDirc.IsEqualTo(a.oDirc, tolerance)
                    && mPt.IsEqualTo(a.mPt, tolerance));
        }

        /// <summary>
        /// Uses Tolerance.Global, the same tolerance the equality operators use.
        /// </summary>
        public bool IsEqualTo(PickPointDescriptor a)
        {
            EvnoTec.ZaldeLix.Geometry.Tolerance con = EvnoTec.ZaldeLix.Geometry.Tolerance.Global;
            return IsEqualTo(a, con);
        }

        /// <summary>
        /// Both operators compare within Tolerance.Global, so two descriptors whose points differ
        /// by less than that tolerance count as equal.
        /// </summary>
        public static bool operator !=(PickPointDescriptor a, PickPointDescriptor b)
        {
            EvnoTec.ZaldeLix.Geometry.Tolerance con = EvnoTec.ZaldeLix.Geometry.Tolerance.Global;
            return !a.IsEqualTo(b, con);
        }

        public static bool operator ==(PickPointDescriptor a, PickPointDescriptor b)
        {
            EvnoTec.ZaldeLix.Geometry.Tolerance con = EvnoTec.ZaldeLix.Geometry.Tolerance.Global;
            return a.IsEqualTo(b, con);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public PickPointKind Kind 
        { 
            get {
                return mPickPtKind;
            }
        }

        public EvnoTec.ZaldeLix.Geometry.Point3d PointOnLine 
        { 
            get {
                return mPt;
            }
        }
            
        public EvnoTec.ZaldeLix.Geometry.Vector3d Direction 
        { 
            get {
                return oDirc;
            }
        }
    }

    //-------------------------------------------------------------------------------
    // Represents a single selected object of a window or crossing selection,
    // together with its pick points.
    //

    public sealed class CrossingOrWindowSelectedObject : SelectedObject
    {
        /// <summary>
        /// Null until SetPickPoints is called; ToString prints no pick points while it is null.
        /// </summary>
        PickPointDescriptor[] mPickPtDesp;

        public CrossingOrWindowSelectedObject(ObjectId id, SelectionMethod method, IntPtr gsMarker) : base(id, method, gsMarker)
        {
        }
        [Obsolete("Use overload taking System::IntPtr instead.")]
        public CrossingOrWindowSelectedObject(ObjectId id, SelectionMethod method, int gsMarker)
            : base(id, method, gsMarker)
        {
        }

        /// <summary>
        /// Stores the array reference as given; later changes to the caller's array show through
        /// GetPickPoints.
        /// </summary>
        internal void SetPickPoints(PickPointDescriptor[] value)
        {
            mPickPtDesp = value;
        }

        public PickPointDescriptor[] GetPickPoints()
        {
            return mPickPtDesp;
        }

        /// <summary>
        /// Wraps the base text in another pair of parentheses and appends each pick point's text
        /// with no separator, e.g. "((id,method,marker,details)(kind,pt,dir)(kind,pt,dir))". This
        /// overload hides the base one instead of overriding it, so a call through a SelectedObject
        /// reference leaves out the pick points.
        /// </summary>
        public string ToString(System.IFormatProvider provider) 
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.Append("(");
            sb.Append(base.ToString(provider));

            if (mPickPtDesp != null) {
                for (int i = 0; i < mPickPtDesp.Length; ++i) {
                    sb.Append(mPickPtDesp[i].ToString(provider));
                }
            }

            sb.Append(")");
            return sb.ToString();
        }

        /// <summary>
        /// This sealed override is reached through any reference, and it binds to this class's
        /// provider overload, so the pick points are always included.
        /// </summary>
        public sealed override string ToString()
        {
            return ToString(null);
        }
    };

    // Represents a single selected object of window or crossingSelection.  This object is part
    // of a SubEntity selection type.
    public sealed class CrossingOrWindowSelectedSubObject : SelectedSubObject
    {
        /// <summary>
        /// Null until SetPickPoints is called; ToString then adds nothing after the base text.
        /// </summary>
        PickPointDescriptor[] mPickPtDesp;

        public CrossingOrWindowSelectedSubObject(FullSubentityPath path, SelectionMethod method, IntPtr gsMarker):
            base(path, method, gsMarker) {
        }
        [Obsolete("Use overload taking System::IntPtr instead.")]
        public CrossingOrWindowSelectedSubObject(FullSubentityPath path, SelectionMethod method, int gsMarker) :
            base(path, method, gsMarker) {
        }
        internal void SetPickPoints(PickPointDescriptor[] value)
        {
            mPickPtDesp = value;
        }
        public PickPointDescriptor[] GetPickPoints() {
            return mPickPtDesp;
        }

        /// <summary>
        /// Same layout as the object variant: the base text in extra parentheses, followed by the
        /// pick point texts with no separator; a call through a SelectedSubObject reference uses
        /// the base overload instead.
        /// </summary>
        public string ToString(System.IFormatProvider provider) {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.Append("(");
            sb.Append(base.ToString(provider));
            if (mPickPtDesp != null) {
                for (int i = 0; i < mPickPtDesp.Length; ++i) {
                    sb.Append(mPickPtDesp[i].ToString(provider));
                }
            }
            sb.Append(")");
            return sb.ToString();
        }

        /// <summary>
        /// Sealed override that routes the parameterless call to this class's provider overload.
        /// </summary>
        public sealed override string ToString() {
            return ToString(null);
        }
    }
}
