using System;
using System.Collections;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Text;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.GraphicsInterface;
using EvnoTec.ZaldeLix.Internal;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.EditorInput
{
	/// <summary> Context for an input point request. (read-only)
	/// </summary>
	/// <remarks>This context allows for obtaining additional relevant information for
	/// an input point request filter or monitor (e.g., current point, osnap mode, etc.).</remarks>
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.PointFilterEventArgs.Context" />
	public sealed class InputPointContext : IDisposable
	{
		/// <summary>
		/// Lazily filled caches for curve and snap data; the accessors shown here do not read them.
		/// </summary>
		private Curve3d[] mAligPaths;

		private CustomObjectSnapMode[] mCustOsnapModeOverrieds;

		private CustomObjectSnapMode[] mCustOsnapMode;

		private FullSubentityPath[] mKeyEnts;

		private FullSubentityPath[] mPickEnts;

		/// <summary>
		/// Raw pointer to the native input point. It is only borrowed: this class never frees it,
		/// and it is valid only while the native request that created it is in progress.
		/// </summary>
		private unsafe ZcEdInputPoint_Zrx* mpInputPoint;

		/// <summary> Get the document for operation
		/// </summary>
		public Document Document
		{
			get
			{
				return null;
			}
		}

		/// <summary> Get the drawing context (use when drawing)
		/// </summary>
		public unsafe ViewportDraw DrawContext
		{
			get
			{
				// The first pointer-sized field of the native input point holds the drawing
				// context. A new managed wrapper is created on every call, so callers should hold
				// on to the returned object rather than read the property repeatedly.
				IntPtr ptr = new IntPtr(*(int*)this.mpInputPoint);
				return (ViewportDraw)RXObject.Create(ptr, false);
			}
		}

		/// <summary> Get the input point history bits
		/// </summary>
		/// <remarks>Check for particular bits in real-time to get the current status (e.g., PointHistoryBits.kOnEntity)</remarks>
		public unsafe PointHistoryBits History
		{
			get
			{
				// Reads the int at byte offset 12 of the native input point. The value is read
				// live, so repeated reads reflect the current state rather than a snapshot.
				return (PointHistoryBits)(*(int*)((byte*)this.mpInputPoint + 12));
			}
		}

		/// <summary> Get the current ObjectSnapMask
		/// </summary>
		/// <remarks>Can be different than the current ObjectSnapOverrides if ZCDB osnap mode changed since the beginning.</remarks>
		public unsafe ObjectSnapMasks ObjectSnapMask
		{
			get
			{
				// Reads the int at byte offset 36. This is the live mask, which can differ from
				// ObjectSnapOverrides at offset 44.
				return (ObjectSnapMasks)(*(int*)((byte*)this.mpInputPoint + 36));
			}
		}

		/// <summary> Get the object snap masks from the start of the request
		/// </summary>
		public unsafe ObjectSnapMasks ObjectSnapOverrides
		{
			get
			{
				// Reads the int at byte offset 44, the mask captured when the request started.
				return (ObjectSnapMasks)(*(int*)((byte*)this.mpInputPoint + 44));
			}
		}

		/// <summary> Get whether the input point was computed.
		/// </summary>
		public unsafe bool PointComputed
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				// The native flag is a single byte at offset 8; any non-zero value counts as true.
				return *(sbyte*)((byte*)this.mpInputPoint + 8) != 0;
			}
		}

		/// <summary> Get the input point tooltip text.
		/// </summary>
		public unsafe string ToolTipText
		{
			get
			{
				// Copies the null-terminated native text at offset 84 into a new managed string,
				// so the result stays usable after the native request ends.
				return new string(*(char**)((byte*)this.mpInputPoint + 84));
			}
		}

		/// <summary>
		/// Stores the pointer without copying the structure it points to, so the context reads
		/// whatever the native object holds at access time.
		/// </summary>
		internal unsafe InputPointContext(ZcEdInputPoint_Zrx* inputPt)
		{
			this.mpInputPoint = inputPt;
		}

		private unsafe void DestroyNative()
		{
			// Clearing the pointer is the only cleanup; the native memory belongs to the caller.
			this.mpInputPoint = null;
		}

		/// <summary> Obtain the CustomObjectSnapMode with the PriorityBits OSmode info
		/// </summary>
		public CustomObjectSnapMode[] GetCustomObjectSnapModes()
		{
			return null;
		}

		/// <summary> Obtain the CustomObjectSnapMode with the input mask
		/// </summary>
		private unsafe CustomObjectSnapMode[] GetCustomObjectSnapModes(ur** arr)
		{
			return null;
		}

		/// <summary> Obtain the CustomObjectSnapMode with the OverridesSnapMode info
		/// </summary>
		public CustomObjectSnapMode[] GetCustomObjectSnapOverrides()
		{
			return null;
		}

		/// <summary>
		/// Disposal only forgets the borrowed pointer. Any property read after Dispose dereferences
		/// null.
		/// </summary>
		protected unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				this.mpInputPoint = null;
			}
		}

		/// <summary> Dispose the editor input context
		/// </summary>
		/// <seealso cref="T:System.IDisposable" />
		public void Dispose()
		{
			this.Dispose(true);
			// There is no finalizer here, but suppressing finalization keeps the standard dispose
			// pattern intact.
			GC.SuppressFinalize(this);
		}
	}

	/// <summary> Point filter result.
	/// </summary>
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.PointFilterEventArgs.Result" />
	public sealed class PointFilterResult : IDisposable
	{
		private unsafe MgPointFilterImp* mpMgPointFltr;

		private unsafe ZcEdInputPointFilterResult* mpInputPointFltrRt;

		/// <summary> Indicate whether the graphics should display an objectSnap glyph.
		/// </summary>
		/// <remarks>The point filtered needs to be from an objectSnap to work.</remarks>
		public unsafe bool DisplayObjectSnapGlyph
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return this.mpInputPointFltrRt->displayObjectSnapGlyph != 0;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				this.mpInputPointFltrRt->displayObjectSnapGlyph = value ? 1 : 0;
			}
		}

		/// <summary> Get or set the new point value
		/// </summary>
		/// <remarks>Any modifications here will replace the point as it has been input by the user</remarks>
		public unsafe Point3d NewPoint
		{
			get
			{
				ZcGePoint3d p = this.mpInputPointFltrRt->newPoint;
				return new Point3d(p.x, p.y, p.z);
			}
			set
			{
				this.mpInputPointFltrRt->newPoint = new ZcGePoint3d { x = value.X, y = value.Y, z = value.Z };
				this.mpInputPointFltrRt->newPointSet = 1;
			}
		}

		/// <summary> Get or set whether the input point request should be redone.
		/// </summary>
		/// <remarks> Calling this has no effect if CallNext == false.</remarks>
		public unsafe bool Retry
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return this.mpInputPointFltrRt->retry != 0;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				this.mpInputPointFltrRt->retry = value ? 1 : 0;
			}
		}

		/// <summary> Get or set the requested tooltip text (use with caution).
		/// </summary>
		/// <remarks>Setting this will not affect the point filter result (see PointMonitorEventArgs.Context.ToolTipText to get input tooltip).</remarks>
		public string ToolTipText
		{
			get
			{
				return null;
			}
			set
			{
			}
		}

		/// <summary>
		/// Both pointers are borrowed from the native filter call and must not be used after that
		/// call returns.
		/// </summary>
		internal unsafe PointFilterResult(ZcEdInputPointFilterResult* filterRet, MgPointFilterImp* pMgPointFltr)
		{
			this.mpMgPointFltr = pMgPointFltr;
			this.mpInputPointFltrRt = filterRet;
		}

		private unsafe void DestroyNative()
		{
			this.mpInputPointFltrRt = null;
		}

		protected unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				// Only the result pointer is cleared; the filter pointer is left as it is.
				this.mpInputPointFltrRt = null;
			}
		}

		/// <summary> Dispose the point filter result
		/// </summary>
		/// <seealso cref="T:System.IDisposable" />
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}

	/// <summary> Event arguments for a PointFilter context.
	/// </summary>
	/// <remarks> These event arguments expose the Context and Result objects as these are the only ones available at this point. </remarks>
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.PointFilterEventArgs.Context" />
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.PointFilterEventArgs.Result" />
	public sealed class PointFilterEventArgs : EventArgs, IDisposable
	{
		/// <summary>
		/// Tells the native side whether to chain to the next filter or to use Result.
		/// </summary>
		private bool mbIsCallNext;

		private InputPointContext mInputContext;

		private unsafe MgPointFilterImp* mpPointFltr;

		private unsafe ZcEdInputPoint_Zrx* mpInputPoint;

		private unsafe ZcEdInputPointFilterResult* mpInputResult;

		private PointFilterResult mPointFltrRet;

		/// <summary> Get or set whether to call next.
		/// </summary>
		/// <remarks>If this is true, the linking filter should call the next registered filter.
		/// Otherwise then the new returned point will be used for the input request.</remarks>
		public bool CallNext
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return this.mbIsCallNext;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				this.mbIsCallNext = value;
			}
		}

		/// <summary> Get the point input request context (read-only).
		/// </summary>
		public unsafe InputPointContext Context
		{
			get
			{
				checked
				{
					InputPointContext result;
					if (this.mInputContext == null)
					{
						// Created on first access and cached, so every read of Context in one
						// event returns the same object, and DestroyNative disposes it together
						// with these arguments.
						this.mInputContext = new InputPointContext(this.mpInputPoint);
						result = this.mInputContext;
					}
					else
					{
						result = this.mInputContext;
					}
					return result;
				}
			}
		}

		/// <summary> Get the point filter result to be returned if call next is false.
		/// </summary>
		public unsafe PointFilterResult Result
		{
			get
			{
				checked
				{
					PointFilterResult result;
					if (this.mPointFltrRet == null)
					{
						// Cached like Context; the result wraps the native result buffer passed to
						// the constructor.
						this.mPointFltrRet = new PointFilterResult(this.mpInputResult, this.mpPointFltr);
						result = this.mPointFltrRet;
					}
					else
					{
						result = this.mPointFltrRet;
					}
					return result;
				}
			}
		}

		internal unsafe PointFilterEventArgs(ZcEdInputPoint_Zrx* pInputParams, ZcEdInputPointFilterResult* pResultParams, MgPointFilterImp* pFilter)
		{
			// Defaults to true, so a handler that changes nothing lets the filter chain continue.
			this.mbIsCallNext = true;
			this.mpInputResult = pResultParams;
			this.mpInputPoint = pInputParams;
			// Both wrappers start null and are created on demand, so no managed objects are
			// allocated unless a handler asks for them.
			this.mInputContext = null;
			this.mPointFltrRet = null;
			this.mpPointFltr = pFilter;
		}

		/// <summary>
		/// The raw pointers are cleared before the cached wrappers are disposed. Either way, every
		/// managed view of the native data ends up with a null pointer.
		/// </summary>
		private unsafe void DestroyNative()
		{
			this.mpInputPoint = null;
			this.mpInputResult = null;
			InputPointContext inputContext = this.mInputContext;
			if (inputContext != null)
			{
				((IDisposable)inputContext).Dispose();
			}
			PointFilterResult filterResult = this.mPointFltrRet;
			if (filterResult != null)
			{
				((IDisposable)filterResult).Dispose();
			}
			this.mpPointFltr = null;
		}

		protected void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				// Everything held is borrowed native state, so cleanup runs only on an explicit
				// Dispose.
				this.DestroyNative();
			}
		}

		/// <summary> Dispose the point filter event args.
		/// </summary>
		/// <seealso cref="T:System.IDisposable" />
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}

	/// <summary> Event arguments for a PointMonitor context.
	/// </summary>
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.PointMonitorEventArgs.Context" />
	public sealed class PointMonitorEventArgs : EventArgs, IDisposable
	{
		private InputPointContext mInputCtxt;

		private unsafe ZcEdInputPoint_Zrx* mpInputPoint;

		private unsafe MgPointMonitorImp* mpMgPtMonitor;

		private unsafe ZcEdInputPointMonitorResult_Zrx* mpInputPointRet;

		/// <summary> Get the point input request context (read-only).
		/// </summary>
		public unsafe InputPointContext Context
		{
			get
			{
				if (this.mInputCtxt == null)
				{
					// Created lazily and cached, as in PointFilterEventArgs, so one context is
					// shared for the life of the event.
					this.mInputCtxt = new InputPointContext(this.mpInputPoint);
				}
				return this.mInputCtxt;
			}
		}

		internal unsafe PointMonitorEventArgs(ZcEdInputPoint_Zrx* pInputPoint, ZcEdInputPointMonitorResult_Zrx* pInputPointRet, MgPointMonitorImp* pMgPointMonitor)
		{
			this.mpInputPointRet = pInputPointRet;
			this.mpInputPoint = pInputPoint;
			this.mInputCtxt = null;
			this.mpMgPtMonitor = pMgPointMonitor;
		}

		private unsafe void DestroyNative()
		{
			this.mpInputPoint = null;
			this.mpInputPointRet = null;
			// Uses a local copy so the null check and the Dispose call act on the same reference.
			InputPointContext mInputCtxt = this.mInputCtxt;
			if (mInputCtxt != null)
			{
				mInputCtxt.Dispose();
			}
			this.mpMgPtMonitor = null;
		}

		protected void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				this.DestroyNative();
			}
		}

		/// <summary> Dispose the point monitor event args.
		/// </summary>
		/// <seealso cref="T:System.IDisposable" />
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}

	/// <summary> Used to access / set the visual style of ZaldeLix.
	/// </summary>
	public sealed class EditorVisualStyle
	{
	}

	/// <summary> Selection object for a fence selection. (read-only)
	/// </summary>
	public sealed class FenceSelectedObject : SelectedObject
	{
		/// <summary>
		/// The array is stored as given, without copying; GetIntersectionPoints hands out the same
		/// reference, so changes made by callers are visible here.
		/// </summary>
		private PickPointDescriptor[] mPickPtDesp;

		/// <summary> Constructor for a FenceSelectedObject.
		/// </summary>
		public FenceSelectedObject(ObjectId id, SelectionMethod method, IntPtr gsMarker, PickPointDescriptor[] descriptors) : base(id, method, gsMarker)
		{
			this.mPickPtDesp = descriptors;
		}

		/// <summary> Constructor for a FenceSelectedObject.
		/// </summary>
		[Obsolete("Use overload taking System::IntPtr instead.")]
		public FenceSelectedObject(ObjectId id, SelectionMethod method, int gsMarker, PickPointDescriptor[] descriptors) : base(id, method, gsMarker)
		{
			this.mPickPtDesp = descriptors;
		}

		/// <summary> Get the list of intersection points.
		/// </summary>
		public PickPointDescriptor[] GetIntersectionPoints()
		{
			return this.mPickPtDesp;
		}

		/// <summary> Allows converting to string.
		/// </summary>
		public new string ToString(IFormatProvider provider)
		{
			// Produces "(" + base text + each descriptor with no separator + ")". A null
			// descriptors array throws NullReferenceException here.
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append("(");
			stringBuilder.Append(base.ToString(provider));
			PickPointDescriptor[] array = this.mPickPtDesp;
			checked
			{
				for (int i = 0; i < array.Length; i++)
				{
					stringBuilder.Append(array[i].ToString(provider));
				}
				stringBuilder.Append(")");
				return stringBuilder.ToString();
			}
		}

		/// <summary> Allows converting to string.
		/// </summary>
		public sealed override string ToString()
		{
			// Passing null uses the current culture for formatting.
			return this.ToString(null);
		}
	}

	/// <summary> Selection object for a fence selection on a FullSubentityPath(SubObject. read-only)
	/// </summary>
	public sealed class FenceSelectedSubObject : SelectedSubObject
	{
		private PickPointDescriptor[] mPickPtDesp;

		/// <summary> Constructor for a FenceSelectedSubObject.
		/// </summary>
		public FenceSelectedSubObject(FullSubentityPath path, SelectionMethod method, IntPtr gsMarker, PickPointDescriptor[] descriptors) : base(path, method, gsMarker)
		{
			// The descriptors are stored by reference, as in FenceSelectedObject.
			this.mPickPtDesp = descriptors;
		}

		/// <summary> Constructor for a FenceSelectedSubObject.
		/// </summary>
		[Obsolete("Use overload taking System::IntPtr instead.")]
		public FenceSelectedSubObject(FullSubentityPath path, SelectionMethod method, int gsMarker, PickPointDescriptor[] descriptors) : base(path, method, gsMarker)
		{
			this.mPickPtDesp = descriptors;
		}

		/// <summary> Get the list of intersection points .
		/// </summary>
		public PickPointDescriptor[] GetIntersectionPoints()
		{
			return this.mPickPtDesp;
		}

		/// <summary> Allows converting to string.
		/// </summary>
		public new string ToString(IFormatProvider provider)
		{
			// Same layout as FenceSelectedObject: the descriptors are concatenated with no
			// separator.
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append("(");
			stringBuilder.Append(base.ToString(provider));
			PickPointDescriptor[] array = this.mPickPtDesp;
			checked
			{
				for (int i = 0; i < array.Length; i++)
				{
					stringBuilder.Append(array[i].ToString(provider));
				}
				stringBuilder.Append(")");
				return stringBuilder.ToString();
			}
		}

		/// <summary> Allows converting to string.
		/// </summary>
		public sealed override string ToString()
		{
			return this.ToString(null);
		}
	}

	/// <summary> Allows obtaining user input from the UI (Use derived classes - eg. JigPromptDistanceOptions) (read-only)
	/// </summary>
	public sealed partial class JigPrompts
	{
		private ZcEdJig.DragStatus mStatus;

		/// <summary>
		/// The jig that owns these prompts; DragStatus and Result are read back by that jig after
		/// an Acquire call.
		/// </summary>
		private Jig mpJig;

		private PromptResult mPromptRet;

		/// <summary> Allows data to be obtained from the UI (angles)
		/// </summary>
		/// <param name="messageAndKeywords">Prompt message for the operator</param>
		/// <param name="globalKeywords">String representing keywords</param>
		public PromptDoubleResult AcquireAngle(string messageAndKeywords, string globalKeywords)
		{
			// Each overload only builds default options and forwards, so all behaviour lives in
			// the options-taking overload.
			return this.AcquireAngle(new JigPromptAngleOptions(messageAndKeywords, globalKeywords));
		}

		/// <summary> Allows data to be obtained from the UI (angles)
		/// </summary>
		/// <param name="message">Prompt message for the operator</param>
		public PromptDoubleResult AcquireAngle(string message)
		{
			return this.AcquireAngle(new JigPromptAngleOptions(message));
		}

		/// <summary> Allows data to be obtained from the UI (angles)
		/// </summary>
		public PromptDoubleResult AcquireAngle()
		{
			return this.AcquireAngle(new JigPromptAngleOptions());
		}

		/// <summary> Allows data to be obtained from the UI (distances)
		/// </summary>
		/// <param name="messageAndKeywords">Prompt message for the operator</param>
		/// <param name="globalKeywords">String representing keywords</param>
		public PromptDoubleResult AcquireDistance(string messageAndKeywords, string globalKeywords)
		{
			return this.AcquireDistance(new JigPromptDistanceOptions(messageAndKeywords, globalKeywords));
		}

		/// <summary> Allows data to be obtained from the UI (distances)
		/// </summary>
		/// <param name="message">Prompt message for the operator</param>
		public PromptDoubleResult AcquireDistance(string message)
		{
			return this.AcquireDistance(new JigPromptDistanceOptions(message));
		}

		/// <summary> Allows data to be obtained from the UI (distances)
		/// </summary>
		public PromptDoubleResult AcquireDistance()
		{
			return this.AcquireDistance(new JigPromptDistanceOptions());
		}

		/// <summary> Allows data to be obtained from the UI (points)
		/// </summary>
		/// <param name="messageAndKeywords">Prompt message for the operator</param>
		/// <param name="globalKeywords">String representing keywords</param>
		public PromptPointResult AcquirePoint(string messageAndKeywords, string globalKeywords)
		{
			return this.AcquirePoint(new JigPromptPointOptions(messageAndKeywords, globalKeywords));
		}

		/// <summary> Allows data to be obtained from the UI (points)
		/// </summary>
		/// <param name="message">Prompt message for the operator</param>
		public PromptPointResult AcquirePoint(string message)
		{
			return this.AcquirePoint(new JigPromptPointOptions(message));
		}

		/// <summary> Allows data to be obtained from the UI (points)
		/// </summary>
		public PromptPointResult AcquirePoint()
		{
			return this.AcquirePoint(new JigPromptPointOptions());
		}

		/// <summary> Allows data to be obtained from the UI (Strings)
		/// </summary>
		/// <param name="messageAndKeywords">Prompt message for the operator</param>
		/// <param name="globalKeywords">String representing keywords</param>
		public PromptResult AcquireString(string messageAndKeywords, string globalKeywords)
		{
			return this.AcquireString(new JigPromptStringOptions(messageAndKeywords, globalKeywords));
		}

		/// <summary> Allows data to be obtained from the UI (Strings)
		/// </summary>
		/// <param name="message">Prompt message for the operator</param>
		public PromptResult AcquireString(string message)
		{
			return this.AcquireString(new JigPromptStringOptions(message));
		}

		/// <summary> Allows data to be obtained from the UI (Strings)
		/// </summary>
		public PromptResult AcquireString()
		{
			return this.AcquireString(new JigPromptStringOptions());
		}

		internal JigPrompts(Jig jig)
		{
			this.mpJig = jig;
		}

		internal ZcEdJig.DragStatus DragStatus
		{
			get
			{
				return this.mStatus;
			}
		}

		internal PromptResult Result
		{
			get
			{
				return this.mPromptRet;
			}
		}
	}

	/// <summary> Base class containing the options for the jig prompts
	/// </summary>
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.PromptOptions" />
	public abstract class JigPromptOptions : PromptOptions
	{
		private CursorType mCursType;

		private UserInputControls mUserInputCtrl;

		/// <summary> Get or set the cursor type for the jig.
		/// </summary>
		public CursorType Cursor
		{
			get
			{
				return this.mCursType;
			}
			set
			{
				this.mCursType = value;
			}
		}

		/// <summary> Get or set the ui control bits for the jig.
		/// </summary>
		/// <remarks> This control is used to specify which type of input control locking clocking can be applied.</remarks>
		public UserInputControls UserInputControls
		{
			get
			{
				return this.mUserInputCtrl;
			}
			set
			{
				this.mUserInputCtrl = value;
			}
		}

		protected internal JigPromptOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords)
		{
			// Every constructor resets to a crosshair cursor with no input controls, so the
			// options start in the same state whichever overload is used.
			this.mCursType = CursorType.Crosshair;
			this.mUserInputCtrl = (UserInputControls)0;
		}

		protected internal JigPromptOptions(string message) : base(message)
		{
			this.mCursType = CursorType.Crosshair;
			this.mUserInputCtrl = (UserInputControls)0;
		}

		/// <summary>
		/// The parameterless form passes an empty message to the base constructor.
		/// </summary>
		protected internal JigPromptOptions() : base("")
		{
			this.mCursType = CursorType.Crosshair;
			this.mUserInputCtrl = (UserInputControls)0;
		}

		/// <summary>
		/// Maps a native drag status to a prompt status and value. Keyword statuses must be handled
		/// before the switch, because the switch only lists values up to Normal.
		/// </summary>
		protected internal void CalculateResult(ZcEdJig.DragStatus status, PromptResult result)
		{
			// Statuses above Normal encode a keyword index counted from KW1. For example, KW1
			// gives index 0 and KW3 gives index 2, which selects the third keyword's global name.
			if (status > ZcEdJig.DragStatus.Normal)
			{
				result.SetStatus(PromptStatus.Keyword);
				int num = checked((int)(status - ZcEdJig.DragStatus.KW1));
				
				// This check runs only in debug builds; in release, an index past the keyword list
				// reaches the indexer unchecked.
				Debug.Assert(Keywords.Count > num);
				result.SetStringResult(Keywords[num].GlobalName);
				return;
			}
			switch (status)
			{
			case ZcEdJig.DragStatus.Modeless:
				result.SetStatus(PromptStatus.Modeless);
				break;
			case ZcEdJig.DragStatus.Cancel:
				result.SetStatus(PromptStatus.Cancel);
				break;
			case ZcEdJig.DragStatus.Null:
				// An empty (Null) response resolves in a fixed order: the default value first,
				// then the default keyword, and only otherwise None.
				if (this.UseDefaultValue)
				{
					result.SetStatus(PromptStatus.OK);
					result.SetValue(this.DefaultValueWorker);
				}
				else if (this.HasDefaultKeyword)
				{
					result.SetStatus(PromptStatus.Keyword);
					result.SetStringResult(this.Keywords.Default);
				}
				else
				{
					result.SetStatus(PromptStatus.None);
				}
				break;
			case ZcEdJig.DragStatus.Normal:
				result.SetStatus(PromptStatus.OK);
				break;
			// Any status not listed, including values between the named ones, is reported as
			// Other.
			default:
				result.SetStatus(PromptStatus.Other);
				break;
			}
		}

		/// <summary>
		/// Repeats the constructor defaults. Derived constructors call it after the base
		/// constructor has run, so any value the base set is reset.
		/// </summary>
		protected internal void CommonInit()
		{
			CursorType cursorType = CursorType.Crosshair;
			this.mCursType = cursorType;
			UserInputControls userInputControls = (UserInputControls)0;
			this.mUserInputCtrl = userInputControls;
		}
	}

	/// <summary> Base class containing the geometry options for the jig prompts
	/// </summary>
	public abstract class JigPromptGeometryOptions : JigPromptOptions
	{
		private Point3d mBasePt;

		private bool mbIsUseBasePt;

		/// <summary> Get or set the base geometry (the point used as the geometry origin)
		/// </summary>
		public Point3d BasePoint
		{
			get
			{
				return this.mBasePt;
			}
			set
			{
				this.mBasePt = value;
			}
		}

		/// <summary> Get or set whether to user the base geometry.
		/// </summary>
		/// <remarks> This should only be set to true if the mouse is the identified user input control.
		/// (see UserInputControls)</remarks>
		public bool UseBasePoint
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return this.mbIsUseBasePt;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				this.mbIsUseBasePt = value;
			}
		}

		/// <summary>
		/// CommonInit runs again after the base constructor, resetting the cursor and controls to
		/// their defaults.
		/// </summary>
		public JigPromptGeometryOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords)
		{
			this.CommonInit();
		}

		public JigPromptGeometryOptions(string message) : base(message)
		{
			this.CommonInit();
		}

		public JigPromptGeometryOptions() : base("")
		{
			this.CommonInit();
		}
	}

	/// <summary> Class containing the angle options for the jig prompts
	/// </summary>
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.JigPromptGeometryOptions" />
	public sealed class JigPromptAngleOptions : JigPromptGeometryOptions
	{
		/// <summary> Set the default value (in Radians)
		/// </summary>
		public double DefaultValue
		{
			set
			{
				// Write-only setter: the angle is stored through DefaultValueWorker and is taken
				// as radians.
				this.DefaultValueWorker = value;
			}
		}

		public JigPromptAngleOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords)
		{
		}

		public JigPromptAngleOptions(string message) : base(message)
		{
		}

		public JigPromptAngleOptions() : base("")
		{
		}
	}

	/// <summary> Class containing the distance options for the jig prompts
	/// </summary>
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.JigPromptGeometryOptions" />
	public sealed class JigPromptDistanceOptions : JigPromptGeometryOptions
	{
		/// <summary> Set the default value.
		/// </summary>
		public double DefaultValue
		{
			set
			{
				this.DefaultValueWorker = value;
			}
		}

		public JigPromptDistanceOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords)
		{
			this.CommonInit();
		}

		public JigPromptDistanceOptions(string message) : base(message)
		{
			this.CommonInit();
		}

		public JigPromptDistanceOptions() : base("")
		{
			this.CommonInit();
		}
	}

	/// <summary> Class containing the point options for the jig prompts
	/// </summary>
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.JigPromptGeometryOptions" />
	public sealed class JigPromptPointOptions : JigPromptGeometryOptions
	{
		/// <summary> Set the default value.
		/// </summary>
		public Point3d DefaultValue
		{
			set
			{
				// Boxes the point into DefaultValueWorker, which CalculateResult passes to
				// SetValue.
				this.DefaultValueWorker = value;
			}
		}

		public JigPromptPointOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords)
		{
			this.CommonInit();
		}

		public JigPromptPointOptions(string message) : base(message)
		{
			this.CommonInit();
		}

		public JigPromptPointOptions() : base("")
		{
			this.CommonInit();
		}
	}

	/// <summary> Class containing the string options for the jig prompts
	/// </summary>
	/// <seealso cref="T:EvnoTec.ZaldeLix.EditorInput.JigPromptOptions" />
	public sealed class JigPromptStringOptions : JigPromptOptions
	{
		/// <summary> Get or set the default value.
		/// </summary>
		public string DefaultValue
		{
			get
			{
				// The cast assumes DefaultValueWorker holds a string or null; any other stored
				// type throws InvalidCastException.
				return (string)this.DefaultValueWorker;
			}
			set
			{
				this.DefaultValueWorker = value;
			}
		}

		public JigPromptStringOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords)
		{
			this.CommonInit();
		}

		public JigPromptStringOptions(string message) : base(message)
		{
			this.CommonInit();
		}

		public JigPromptStringOptions() : base("")
		{
			this.CommonInit();
		}
	}

	/// <summary> Selected object for the pickPoint selection. (read-only)
	/// </summary>
	public sealed class PickPointSelectedObject : SelectedObject
	{
		private PickPointDescriptor mPickPtDesp;

		/// <summary> Get the pick point.
		/// </summary>
		public PickPointDescriptor PickPoint
		{
			get
			{
				return this.mPickPtDesp;
			}
		}

		/// <summary> Constructor for a PickPointSelectedObject.
		/// </summary>
		public PickPointSelectedObject(ObjectId id, SelectionMethod method, IntPtr gsMarker, PickPointDescriptor descriptor) : base(id, method, gsMarker)
		{
			this.mPickPtDesp = descriptor;
		}

		/// <summary> Constructor for a PickPointSelectedObject.
		/// </summary>
		[Obsolete("Use overload taking System::IntPtr instead.")]
		public PickPointSelectedObject(ObjectId id, SelectionMethod method, int gsMarker, PickPointDescriptor descriptor) : base(id, method, gsMarker)
		{
			this.mPickPtDesp = descriptor;
		}

		/// <summary> Allows converting to string.
		/// </summary>
		public new string ToString(IFormatProvider provider)
		{
			object[] array = new object[2];
			array[0] = base.ToString(provider);
			PickPointDescriptor pickPointDescriptor = this.mPickPtDesp;
			array[1] = pickPointDescriptor;
			// Format "({0},{1})": the base text, then the pick point descriptor.
			return string.Format(provider, "({0},{1})", array);
		}

		/// <summary> Allows converting to string.
		/// </summary>
		public sealed override string ToString()
		{
			return this.ToString(null);
		}
	}

	/// <summary> Selected sub-object for the pickPoint selection. (read-only)
	/// </summary>
	public sealed class PickPointSelectedSubObject : SelectedSubObject
	{
		private PickPointDescriptor mPickPtDesp;

		/// <summary> Get the pick point.
		/// </summary>
		public PickPointDescriptor PickPoint
		{
			get
			{
				return this.mPickPtDesp;
			}
		}

		/// <summary> Constructor for a PickPointSelectedSubObject that pickPoint selects a subobject.
		/// </summary>
		public PickPointSelectedSubObject(FullSubentityPath path, SelectionMethod method, IntPtr gsMarker, PickPointDescriptor descriptor) : base(path, method, gsMarker)
		{
			this.mPickPtDesp = descriptor;
		}

		/// <summary> Constructor for a PickPointSelectedSubObject that pickPoint selects a subobject.
		/// </summary>
		[Obsolete("Use overload taking System::IntPtr instead.")]
		public PickPointSelectedSubObject(FullSubentityPath path, SelectionMethod method, int gsMarker, PickPointDescriptor descriptor) : base(path, method, gsMarker)
		{
			this.mPickPtDesp = descriptor;
		}

		/// <summary> Allows converting to string.
		/// </summary>
		public new string ToString(IFormatProvider provider)
		{
			object[] array = new object[2];
			array[0] = base.ToString(provider);
			PickPointDescriptor pickPointDescriptor = this.mPickPtDesp;
			array[1] = pickPointDescriptor;
			// Same format as PickPointSelectedObject.
			return string.Format(provider, "({0},{1})", array);
		}

		/// <summary> Allows converting to string.
		/// </summary>
		public sealed override string ToString()
		{
			return this.ToString(null);
		}
	}

	/// <summary> Represents a delayed request to marshal a SelectionSet's data
	/// </summary>
	/// <remarks> Used internally</remarks>
	public sealed partial class SelectionSetDelayMarshalled : SelectionSet
	{
		private ZdsName mZdsName;

		private int mLenght;

		private ObjectId[] mObjIds;

		private ArrayList mArrList;

		/// <summary>
		/// A non-zero name1 means a native set name is already held; otherwise the base class
		/// supplies it.
		/// </summary>
		internal sealed override ZdsName GetZdsName()
		{
			if (this.mZdsName.name1 != 0)
			{
				return this.mZdsName;
			}
			return base.GetZdsName();
		}

		/// <summary>
		/// The enumerator indexes this set, bounded by Count.
		/// </summary>
		public sealed override IEnumerator GetEnumerator()
		{
			return new SelectedObjectEnumerator(this);
		}

		/// <summary>
		/// On explicit dispose, native cleanup runs first, and the finally block makes sure the
		/// base is still disposed if that cleanup throws. The return skips the Dispose(false) call
		/// below.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected sealed override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				try
				{
					this.DestroyNative();
					return;
				}
				finally
				{
					base.Dispose(true);
				}
			}
			// This is reached only from the finalizer path.
			base.Dispose(false);
		}

		/// <summary>Get the underlying ZdsName. (read-only)
		/// </summary>
		public ZdsName Name
		{
			get
			{
				return this.mZdsName;
			}
		}

		/// <summary>Get the number of objects in the selection set. (read-only)
		/// </summary>
		public override int Count
		{
			get
			{
				// Returns the stored length, not the length of the id array.
				return this.mLenght;
			}
		}
	}

	/// <summary> Context for method-delegate of event fired from a SelectionSet.
	/// </summary>
	/// <remarks>Used internally in Automation.</remarks>
	internal sealed class SelectionSetEventContextMarshalled : SelectionSet
	{
		private bool mbSubSSet;

		private ObjectId[] mObjectIds;

		private unsafe ZcEdSelectionSetService* mSSetService;

		private void DestroyNative()
		{
		}

		public sealed override IEnumerator GetEnumerator()
		{
			return new SelectedObjectEnumerator(this);
		}

		public sealed override ObjectId[] GetObjectIds()
		{
			// Returns the internal array itself, so callers share and can modify it.
			return this.mObjectIds;
		}

		[HandleProcessCorruptedStateExceptions]
		protected sealed override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				try
				{
					this.DestroyNative();
					return;
				}
				finally
				{
					base.Dispose(true);
				}
			}
			base.Dispose(false);
		}

		/// <summary> Get the number of objects in the selection set. (read-only)
		/// </summary>
		public override int Count
		{
			get
			{
				// Throws NullReferenceException if no ids were set. The cast to int assumes fewer
				// than 2^31 ids.
				return (int)this.mObjectIds.LongLength;
			}
		}

		internal unsafe SelectionSetEventContextMarshalled(NativeObjectIdArray* objIds, ZcEdSelectionSetService* ssetService, [MarshalAs(UnmanagedType.U1)] bool subSSet)
		{
			this.mObjectIds = Module1.ObjectIdArrayToManaged(objIds);
			this.mSSetService = ssetService;
			this.mbSubSSet = subSSet;
		}

		/// <summary>
		/// The event reports only ids, so how each object was selected is not known here.
		/// </summary>
		public override SelectedObject this[int index] => new SelectedObject(this.mObjectIds[index], SelectionMethod.Unavailable, IntPtr.Zero);
	}
}

/// <summary>
/// Forward-only enumerator over a SelectionSet by index. It reads Count on every step, so changes
/// to the set's size during enumeration take effect immediately.
/// </summary>
internal class SelectedObjectEnumerator : IEnumerator
{
	private EvnoTec.ZaldeLix.EditorInput.SelectionSet mSSet;

	private int mIndex;

	public SelectedObjectEnumerator(EvnoTec.ZaldeLix.EditorInput.SelectionSet selSet)
	{
		this.mSSet = selSet;
		// Starts at -1 so that the first MoveNext call moves to index 0.
		this.mIndex = -1;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public virtual bool MoveNext()
	{
		// The index keeps growing after the end is reached; Reset returns it to -1.
		this.mIndex = this.mIndex + 1;
		return this.mIndex < this.mSSet.Count;
	}

	public virtual void Reset()
	{
		this.mIndex = -1;
	}

	public virtual object Current
	{
		get
		{
			int index = this.mIndex;
			// Current is valid only between a successful MoveNext and the end. It throws
			// InvalidOperationException before the first MoveNext, after the end, or after Reset.
			if (index >= 0 && index < this.mSSet.Count)
			{
				return this.mSSet[index];
			}
			throw new InvalidOperationException();
		}
	}
}
