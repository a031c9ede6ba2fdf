/*
 * Builds the function tables through which the host calls managed code for input reactors, point
 * monitors and filters, jigs and drawables. Each table is allocated once from the native heap and
 * shared. Each thunk reads its Editor, handler or jig from a GC handle at a fixed byte offset in
 * the block the host passes, then raises the matching managed event. ManagedHeapTools fills those
 * blocks and registers them with the document: roots are set before registration, and teardown
 * unregisters before freeing roots and memory. Modeless-window interaction and native array copies
 * follow the same raw-offset approach.
 */
using System;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Geometry;
using ZaldeLix.Host;

/// <summary>
/// The editor's native glue: the input-context reactor (table at 0, Editor handle at 8), the point
/// monitor and point filter (table at 0, handler handle at 8, Editor handle at 12), the jigs (table
/// at 0, Jig handle at 8, a drawing jig's drawable at 16) and the user-interaction context
/// (document at 0, hidden window at 8). Their tables hold the Module1 notification thunks.
/// </summary>
internal partial class Module1
{
    /// <summary>
    /// Each table pointer is null until its builder first runs, then shared by every block that
    /// receives it; once set it is not rebuilt.
    /// </summary>
    private static unsafe ZcEdInputContextReactorVtbl* s_inputContextVtbl;
    private static unsafe ZcEdInputPointMonitorVtbl* s_pointMonitorVtbl;
    private static unsafe ZcEdInputPointFilterVtbl* s_pointFilterVtbl;
    private static unsafe ZcEdJigVtbl* s_entityJigVtbl;
    private static unsafe ZcEdJigVtbl* s_drawJigVtbl;
    private static unsafe ZcGiDrawableVtbl* s_jigEntityVtbl;

    internal static unsafe ZcEdInputContextReactorVtbl* InputContextVtbl()
    {
        // Built on the first call from memory given by @new; later calls return the same table, so
        // reactors made at different times share it.
        if (s_inputContextVtbl == null)
        {
            ZcEdInputContextReactorVtbl* v = (ZcEdInputContextReactorVtbl*)@new((ulong)sizeof(ZcEdInputContextReactorVtbl));
            // The inner cast gives the thunk's own signature, and the outer cast retypes its first
            // parameter as void*, the shape the slot expects. The host passes the reactor block as
            // that argument, which is why each thunk can read its Editor at offset 8.
            v->beginGetPoint = (delegate*<void*, ZcGePoint3d*, char*, int, char*, void>)(delegate*<MgInputContextReactorImp*, ZcGePoint3d*, char*, int, char*, void>)&ReactorPromptingForPoint;
            v->endGetPoint = (delegate*<void*, Zcad.PromptStatus, ZcGePoint3d*, char**, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, ZcGePoint3d*, char**, void>)&ReactorPromptedForPoint;
            v->beginGetAngle = (delegate*<void*, ZcGePoint3d*, char*, int, char*, void>)(delegate*<MgInputContextReactorImp*, ZcGePoint3d*, char*, int, char*, void>)&ReactorPromptingForAngle;
            v->endGetAngle = (delegate*<void*, Zcad.PromptStatus, double*, char**, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, double*, char**, void>)&ReactorPromptedForAngle;
            v->beginGetDistance = (delegate*<void*, ZcGePoint3d*, char*, int, char*, void>)(delegate*<MgInputContextReactorImp*, ZcGePoint3d*, char*, int, char*, void>)&ReactorPromptingForDistance;
            v->endGetDistance = (delegate*<void*, Zcad.PromptStatus, double*, char**, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, double*, char**, void>)&ReactorPromptedForDistance;
            v->beginGetCorner = (delegate*<void*, ZcGePoint3d*, char*, int, char*, void>)(delegate*<MgInputContextReactorImp*, ZcGePoint3d*, char*, int, char*, void>)&ReactorPromptingForCorner;
            v->endGetCorner = (delegate*<void*, Zcad.PromptStatus, ZcGePoint3d*, char**, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, ZcGePoint3d*, char**, void>)&ReactorPromptedForCorner;
            v->beginGetString = (delegate*<void*, char*, int, void>)(delegate*<MgInputContextReactorImp*, char*, int, void>)&ReactorPromptingForString;
            v->endGetString = (delegate*<void*, Zcad.PromptStatus, char*, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, char*, void>)&ReactorPromptedForString;
            v->beginGetKeyword = (delegate*<void*, char*, int, char*, void>)(delegate*<MgInputContextReactorImp*, char*, int, char*, void>)&ReactorPromptingForKeyword;
            v->endGetKeyword = (delegate*<void*, Zcad.PromptStatus, char**, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, char**, void>)&ReactorPromptedForKeyword;
            v->beginGetInteger = (delegate*<void*, int*, char*, int, char*, void>)(delegate*<MgInputContextReactorImp*, int*, char*, int, char*, void>)&ReactorPromptingForInteger;
            v->endGetInteger = (delegate*<void*, Zcad.PromptStatus, int*, char**, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, int*, char**, void>)&ReactorPromptedForInteger;
            v->beginGetReal = (delegate*<void*, double*, char*, int, char*, void>)(delegate*<MgInputContextReactorImp*, double*, char*, int, char*, void>)&ReactorPromptingForDouble;
            v->endGetReal = (delegate*<void*, Zcad.PromptStatus, double*, char**, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, double*, char**, void>)&ReactorPromptedForDouble;
            v->beginEntsel = (delegate*<void*, char*, int, char*, void>)(delegate*<MgInputContextReactorImp*, char*, int, char*, void>)&ReactorPromptingForEntity;
            v->endEntsel = (delegate*<void*, Zcad.PromptStatus, ZcDbObjectId*, ZcGePoint3d*, char*, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, ZcDbObjectId*, ZcGePoint3d*, char*, void>)&ReactorPromptedForEntity;
            v->beginNentselp = (delegate*<void*, char*, int, int, char*, void>)(delegate*<MgInputContextReactorImp*, char*, int, int, char*, void>)&ReactorPromptingForNestedEntity;
            v->endNentselp = (delegate*<void*, Zcad.PromptStatus, ZcDbObjectId, ZcGePoint3d*, ZcGeMatrix3d*, resbuf*, char*, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, ZcDbObjectId, ZcGePoint3d*, ZcGeMatrix3d*, resbuf*, char*, void>)&ReactorPromptedForNestedEntity;
            // Here the point and id arrays are retyped to void* as well; the thunks still read
            // them as NativePoint3dArray and NativeObjectIdArray.
            v->beginSSGet = (delegate*<void*, char*, int, char*, char*, void*, resbuf*, void>)(delegate*<MgInputContextReactorImp*, char*, int, char*, char*, NativePoint3dArray*, resbuf*, void>)&ReactorPromptingForSelection;
            v->endSSGet = (delegate*<void*, Zcad.PromptStatus, void*, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, NativeObjectIdArray*, void>)&ReactorPromptedForSelection;
            v->beginDragSequence = (delegate*<void*, char*, void>)(delegate*<MgInputContextReactorImp*, char*, void>)&ReactorDragging;
            v->endDragSequence = (delegate*<void*, Zcad.PromptStatus, ZcGePoint3d*, ZcGeVector3d*, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, ZcGePoint3d*, ZcGeVector3d*, void>)&ReactorDraggingEnded;
            v->beginQuiescentState = (delegate*<void*, void>)(delegate*<MgInputContextReactorImp*, void>)&ReactorEnteringQuiescentState;
            v->endQuiescentState = (delegate*<void*, void>)(delegate*<MgInputContextReactorImp*, void>)&ReactorLeavingQuiescentState;
            v->ssgetAddFilter = (delegate*<void*, int, ZcEdSelectionSetService*, void*, void*, void>)(delegate*<MgInputContextReactorImp*, int, ZcEdSelectionSetService*, NativeObjectIdArray*, NativeObjectIdArray*, void>)&ReactorSelectionAdded;
            v->ssgetRemoveFilter = (delegate*<void*, int, ZcEdSelectionSetService*, void*, void*, void*, void*, void>)(delegate*<MgInputContextReactorImp*, int, ZcEdSelectionSetService*, NativeObjectIdArray*, NativeObjectIdArray*, NativeIntArray*, NativeSubIntArray*, void>)&ReactorSelectionRemoved;
            v->endSSGetFilter = (delegate*<void*, Zcad.PromptStatus, int, ZcEdSelectionSetService*, void*, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, int, ZcEdSelectionSetService*, NativeObjectIdArray*, void>)&ReactorPromptForSelectionEnding;
            v->endEntselFilter = (delegate*<void*, Zcad.PromptStatus, ZcDbObjectId*, ZcGePoint3d*, ZcEdSelectionSetService*, void>)(delegate*<MgInputContextReactorImp*, Zcad.PromptStatus, ZcDbObjectId*, ZcGePoint3d*, ZcEdSelectionSetService*, void>)&ReactorPromptForEntityEnding;
            v->rollover = (delegate*<void*, ZcDbFullSubentPath*, ZcDbFullSubentPath*, void>)(delegate*<MgInputContextReactorImp*, ZcDbFullSubentPath*, ZcDbFullSubentPath*, void>)&ReactorRollover;
            // The pointer is stored only after every slot above is filled.
            s_inputContextVtbl = v;
        }
        return s_inputContextVtbl;
    }

    internal static unsafe void ReactorPromptingForPoint(MgInputContextReactorImp* a, ZcGePoint3d* pointIn, char* promptString, int initGetFlags, char* pKeywords)
    {
        // Offset 8 of the reactor block holds the Editor root. The host's raw base point, prompt,
        // flags and keywords become a PromptPointOptions for the event.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForPoint(new PromptPointOptionsEventArgs(new PromptPointOptions(pointIn, promptString, initGetFlags, pKeywords)));
    }

    internal static unsafe void ReactorPromptedForPoint(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, ZcGePoint3d* pointOut, char** pKeyword)
    {
        // The point is read through a double* as three doubles. *pKeyword is dereferenced, so the
        // host has to pass a readable keyword slot.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForPoint(new PromptPointResultEventArgs(new PromptPointResult((int)returnStatus, new string(*pKeyword), (double*)pointOut)));
    }

    internal static unsafe void ReactorPromptingForAngle(MgInputContextReactorImp* a, ZcGePoint3d* pointIn, char* promptString, int initGetFlags, char* pKeywords)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForAngle(new PromptAngleOptionsEventArgs(new PromptAngleOptions(pointIn, promptString, initGetFlags, pKeywords)));
    }

    internal static unsafe void ReactorPromptedForAngle(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, double* angle, char** pKeyword)
    {
        // *angle is read at once, so the event sees a copy of the host's angle rather than the
        // native value.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForAngle(new PromptDoubleResultEventArgs(new PromptDoubleResult(returnStatus, *angle, *pKeyword)));
    }

    internal static unsafe void ReactorPromptingForDistance(MgInputContextReactorImp* a, ZcGePoint3d* pointIn, char* promptString, int initGetFlags, char* pKeywords)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForDistance(new PromptDistanceOptionsEventArgs(new PromptDistanceOptions(pointIn, promptString, initGetFlags, pKeywords)));
    }

    internal static unsafe void ReactorPromptedForDistance(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, double* distance, char** pKeyword)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForDistance(new PromptDoubleResultEventArgs(new PromptDoubleResult(returnStatus, *distance, *pKeyword)));
    }

    internal static unsafe void ReactorPromptingForCorner(MgInputContextReactorImp* a, ZcGePoint3d* firstCorner, char* promptString, int initGetFlags, char* pKeywords)
    {
        // Corner prompts reuse the point options, with the first corner in place of the base
        // point.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForCorner(new PromptPointOptionsEventArgs(new PromptPointOptions(firstCorner, promptString, initGetFlags, pKeywords)));
    }

    internal static unsafe void ReactorPromptedForCorner(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, ZcGePoint3d* secondCorner, char** pKeyword)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForCorner(new PromptPointResultEventArgs(new PromptPointResult((int)returnStatus, new string(*pKeyword), (double*)secondCorner)));
    }

    internal static unsafe void ReactorPromptingForString(MgInputContextReactorImp* a, char* promptString, int initGetFlags)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForString(new PromptStringOptionsEventArgs(new PromptStringOptions(promptString, initGetFlags)));
    }

    internal static unsafe void ReactorPromptedForString(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, char* pString)
    {
        // The string result takes the host's text pointer directly, while a keyword result goes
        // through one more indirection.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForString(new PromptStringResultEventArgs(new PromptResult(returnStatus, pString)));
    }

    internal static unsafe void ReactorPromptingForKeyword(MgInputContextReactorImp* a, char* promptString, int initGetFlags, char* pKeywords)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForKeyword(new PromptKeywordOptionsEventArgs(new PromptKeywordOptions(promptString, initGetFlags, pKeywords)));
    }

    internal static unsafe void ReactorPromptedForKeyword(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, char** pKeyword)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForKeyword(new PromptStringResultEventArgs(new PromptResult(returnStatus, *pKeyword)));
    }

    internal static unsafe void ReactorPromptingForInteger(MgInputContextReactorImp* a, int* dfault, char* promptString, int initGetFlags, char* pKeywords)
    {
        // dfault points at the host's default integer and is handed straight to the options.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForInteger(new PromptIntegerOptionsEventArgs(new PromptIntegerOptions(dfault, promptString, initGetFlags, pKeywords)));
    }

    internal static unsafe void ReactorRollover(MgInputContextReactorImp* a, ZcDbFullSubentPath* subEntityPath, ZcDbFullSubentPath* highlightPath)
    {
        // Both sub-entity paths go to RolloverEventArgs as the host's own pointers.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FireRollover(new RolloverEventArgs(subEntityPath, highlightPath));
    }

    // ---- point monitors and filters ----

    internal static unsafe ZcEdInputPointMonitorVtbl* PointMonitorVtbl()
    {
        if (s_pointMonitorVtbl == null)
        {
            // Holds one slot, filled the same lazy way and shared by all monitors.
            ZcEdInputPointMonitorVtbl* v = (ZcEdInputPointMonitorVtbl*)@new((ulong)sizeof(ZcEdInputPointMonitorVtbl));
            v->monitorInputPoint = (delegate*<void*, ZcEdInputPoint_Zrx*, ZcEdInputPointMonitorResult_Zrx*, void>)(delegate*<MgPointMonitorImp*, ZcEdInputPoint_Zrx*, ZcEdInputPointMonitorResult_Zrx*, void>)&PointMonitorInputPoint;
            s_pointMonitorVtbl = v;
        }
        return s_pointMonitorVtbl;
    }

    internal static unsafe ZcEdInputPointFilterVtbl* PointFilterVtbl()
    {
        if (s_pointFilterVtbl == null)
        {
            ZcEdInputPointFilterVtbl* v = (ZcEdInputPointFilterVtbl*)@new((ulong)sizeof(ZcEdInputPointFilterVtbl));
            // The filter's one slot returns an int, which tells the host whether the next filter
            // runs.
            v->processInputPoint = (delegate*<void*, ZcEdInputPoint_Zrx*, ZcEdInputPointFilterResult*, int>)(delegate*<MgPointFilterImp*, ZcEdInputPoint_Zrx*, ZcEdInputPointFilterResult*, int>)&PointFilterInputPoint;
            s_pointFilterVtbl = v;
        }
        return s_pointFilterVtbl;
    }

    /// <summary>The monitor's handlers hear the input point, with the Editor as sender.</summary>
    internal static unsafe void PointMonitorInputPoint(MgPointMonitorImp* a, ZcEdInputPoint_Zrx* input, ZcEdInputPointMonitorResult_Zrx* result)
    {
        // Offset 8 holds the monitor's handlers and offset 12 its Editor. With no handler the call
        // returns and the host goes on.
        PointMonitorEventHandler handler = PointMonitorRootGet((PointMonitorGcRoot*)((byte*)a + 8L));
        if (handler == null)
            return;
        // using disposes the args once the handlers return, so a handler must not keep them.
        using (PointMonitorEventArgs e = new PointMonitorEventArgs(input, result, a))
            handler(EditorRootGet((EditorGcRoot*)((byte*)a + 12L)), e);
    }

    /// <summary>The filter's handlers may replace the point; returns nonzero when the next filter decides.</summary>
    internal static unsafe int PointFilterInputPoint(MgPointFilterImp* a, ZcEdInputPoint_Zrx* input, ZcEdInputPointFilterResult* result)
    {
        // Unlike the monitor, the filter keeps its handlers in a plain GC handle at offset 8, set
        // by PointFilterRootInit and changed by Add and RemovePointFilterHandler.
        PointFilterEventHandler handler = (PointFilterEventHandler)HandleGet((byte*)a + 8L);
        // No handler returns 1, leaving the decision to the next filter.
        if (handler == null)
            return 1;
        using (PointFilterEventArgs e = new PointFilterEventArgs(input, result, a))
        {
            handler(EditorRootGet((EditorGcRoot*)((byte*)a + 12L)), e);
            // CallNext true gives 1 and false gives 0.
            return e.CallNext ? 1 : 0;
        }
    }

    /// <summary>A GC handle kept in a 4-byte slot, as the other roots keep theirs.</summary>
    private static unsafe void HandleInit(void* slot, object target)
    {
        *(int*)slot = (int)GCHandle.ToIntPtr(GCHandle.Alloc(target));
    }

    /// <summary>
    /// Reads the 4-byte slot back as a handle. A slot that was never initialized, or has been
    /// freed, holds 0, and FromIntPtr throws for it.
    /// </summary>
    private static unsafe object HandleGet(void* slot) => GCHandle.FromIntPtr(new IntPtr(*(int*)slot)).Target;

    private static unsafe void HandleSet(void* slot, object target)
    {
        // The same handle is kept and only its target changes, so the value in the slot stays
        // valid.
        GCHandle h = GCHandle.FromIntPtr(new IntPtr(*(int*)slot));
        h.Target = target;
    }

    private static unsafe void HandleFree(void* slot)
    {
        // The slot is zeroed after the free so it holds no stale handle; HandleInit must run again
        // before the slot is reused.
        GCHandle.FromIntPtr(new IntPtr(*(int*)slot)).Free();
        *(int*)slot = 0;
    }

    /// <summary>
    /// The filter's handle starts with no target; AddPointFilterHandler sets the first handler.
    /// </summary>
    internal static unsafe void PointFilterRootInit(MgPointFilterImp* a) => HandleInit((byte*)a + 8L, null);
    internal static unsafe void PointFilterRootFree(MgPointFilterImp* a) => HandleFree((byte*)a + 8L);

    internal static unsafe void AddPointFilterHandler(MgPointFilterImp* a, PointFilterEventHandler b)
    {
        // Combine with a null list returns b alone, so the first add needs no special case. Each
        // add appends, so a handler added twice runs twice.
        HandleSet((byte*)a + 8L, Delegate.Combine((PointFilterEventHandler)HandleGet((byte*)a + 8L), b));
    }

    /// <summary>True when the last handler has gone.</summary>
    internal static unsafe bool RemovePointFilterHandler(MgPointFilterImp* a, PointFilterEventHandler b)
    {
        // Remove drops the last occurrence of b, and removing a handler not in the list leaves it
        // unchanged. For a list holding only b, rest is null and true is returned.
        Delegate rest = Delegate.Remove((PointFilterEventHandler)HandleGet((byte*)a + 8L), b);
        HandleSet((byte*)a + 8L, rest);
        return rest == null;
    }

    // ---- jigs ----

    private static unsafe ZcEdJigVtbl* EntityJigVtbl()
    {
        if (s_entityJigVtbl == null)
        {
            // Entity and drawing jigs get separate tables: both use JigSampler, but they differ in
            // update and in filling the entity slot or the drawable slot.
            ZcEdJigVtbl* v = (ZcEdJigVtbl*)@new((ulong)sizeof(ZcEdJigVtbl));
            v->sampler = (delegate*<void*, ZcEdJig.DragStatus>)(delegate*<ZcMgJig*, ZcEdJig.DragStatus>)&JigSampler;
            v->update = (delegate*<void*, int>)(delegate*<ZcMgEntityJig*, int>)&EntityJigUpdate;
            v->entity = (delegate*<void*, ZcDbEntity*>)(delegate*<ZcMgEntityJig*, ZcDbEntity*>)&EntityJigEntity;
            s_entityJigVtbl = v;
        }
        return s_entityJigVtbl;
    }

    private static unsafe ZcEdJigVtbl* DrawJigVtbl()
    {
        if (s_drawJigVtbl == null)
        {
            ZcEdJigVtbl* v = (ZcEdJigVtbl*)@new((ulong)sizeof(ZcEdJigVtbl));
            v->sampler = (delegate*<void*, ZcEdJig.DragStatus>)(delegate*<ZcMgJig*, ZcEdJig.DragStatus>)&JigSampler;
            v->update = (delegate*<void*, int>)(delegate*<ZcMgDrawJig*, int>)&DrawJigUpdate;
            v->drawable = (delegate*<void*, ZcDbEntity*>)(delegate*<ZcMgDrawJig*, ZcDbEntity*>)&DrawJigEntity;
            s_drawJigVtbl = v;
        }
        return s_drawJigVtbl;
    }

    private static unsafe ZcGiDrawableVtbl* JigEntityVtbl()
    {
        if (s_jigEntityVtbl == null)
        {
            // The drawable's two draw slots send world and viewport drawing to the jig-entity
            // thunks.
            ZcGiDrawableVtbl* v = (ZcGiDrawableVtbl*)@new((ulong)sizeof(ZcGiDrawableVtbl));
            v->worldDraw = (delegate*<void*, ZcGiWorldDraw*, int>)(delegate*<ZcMgJigEntity*, ZcGiWorldDraw*, int>)&JigEntityWorldDraw;
            v->viewportDraw = (delegate*<void*, ZcGiViewportDraw*, void>)(delegate*<ZcMgJigEntity*, ZcGiViewportDraw*, void>)&JigEntityViewportDraw;
            s_jigEntityVtbl = v;
        }
        return s_jigEntityVtbl;
    }

    internal static unsafe ZcMgJig* ConstructEntityJig(EntityJig jig)
    {
        // The block is 24 bytes: table at 0, Jig root at 8; offset 16 is written only for drawing
        // jigs.
        ZcMgJig* a = (ZcMgJig*)@new(24);
        *(ZcEdJigVtbl**)a = EntityJigVtbl();
        // The root is initialized before it is assigned, the same order ConstructDrawJig uses.
        JigRootInit((JigGcRoot*)((byte*)a + 8L));
        JigRootAssign((JigGcRoot*)((byte*)a + 8L), jig);
        return a;
    }

    /// <summary>A drawing jig also owns the drawable that draws it; the drawable learns its jig when first asked for.</summary>
    internal static unsafe ZcMgJig* ConstructDrawJig(DrawJig jig)
    {
        ZcMgJig* a = (ZcMgJig*)@new(24);
        *(ZcEdJigVtbl**)a = DrawJigVtbl();
        JigRootInit((JigGcRoot*)((byte*)a + 8L));
        JigRootAssign((JigGcRoot*)((byte*)a + 8L), jig);
        // The drawable is 16 bytes: its table at 0 and a drawing-jig root at 8, which is only
        // initialized here. Its pointer is stored in the jig block at offset 16.
        ZcMgJigEntity* entity = (ZcMgJigEntity*)@new(16);
        *(ZcGiDrawableVtbl**)entity = JigEntityVtbl();
        DrawJigRootInit((DrawJigGcRoot*)((byte*)entity + 8L));
        *(ZcMgJigEntity**)((byte*)a + 16L) = entity;
        return a;
    }

    // ---- user interaction from a modeless window ----

    /// <summary>Hides the active window for the interaction when asked to.</summary>
    internal static unsafe MgUserInteractionContext* ConstructUserInteractionContext(MgUserInteractionContext* a, ZcApDocument* doc, [MarshalAs(UnmanagedType.U1)] bool hideWindow)
    {
        // When hideWindow is false, window stays null, so no interaction begins and
        // DestroyUserInteractionContext ends none.
        HWND__* window = hideWindow ? GetActiveWindow() : null;
        *(ZcApDocument**)a = doc;
        *(HWND__**)((byte*)a + 8L) = window;
        if (window != null)
            zcedBeginUserInteraction(doc, window);
        return a;
    }

    /// <summary>Brings the hidden window back.</summary>
    internal static unsafe void DestroyUserInteractionContext(MgUserInteractionContext* a)
    {
        // Ends the interaction only if one began, then clears the slot so a second call does
        // nothing.
        HWND__* window = *(HWND__**)((byte*)a + 8L);
        if (window != null)
            zcedEndUserInteraction(*(ZcApDocument**)a, window);
        *(HWND__**)((byte*)a + 8L) = null;
    }

    // ---- arrays ----

    internal static unsafe ObjectId[] ObjectIdArrayToManaged(NativeObjectIdArray* array)
    {
        // A null native array gives an empty array, never null.
        if (array == null)
            return new ObjectId[0];
        ObjectId[] ids = new ObjectId[ObjectIdArrayLength(array)];
        for (int i = 0; i < ids.Length; i++)
            ids[i] = new ObjectId(new IntPtr(ObjectIdArrayAt(array, i)->m_id));
        return ids;
    }
}

/// <summary>
/// Native storage for the editor's reactor, monitor and filter: raw blocks from the native heap,
/// constructed in place and registered with the document they serve.
/// </summary>
internal static class ManagedHeapTools
{
    internal static unsafe void* @new(uint size) => Module1.@new(size);
    internal static unsafe void delete(void* p) => Module1.delete(p);

    /// <summary>
    /// Reads the Editor from the root at the given offset: 8 in an input reactor, 12 in a monitor
    /// or filter.
    /// </summary>
    private static unsafe Editor EditorOf(void* block, long offset) => Module1.EditorRootGet((EditorGcRoot*)((byte*)block + offset));

    internal static unsafe MgInputContextReactorImp* ConstructInputContextReactor(MgInputContextReactorImp* imp, Editor editor)
    {
        *(ZcEdInputContextReactorVtbl**)imp = Module1.InputContextVtbl();
        // Construction does not register the reactor, so the host does not call it until an event
        // type is added.
        Module1.EditorRootInit((EditorGcRoot*)((byte*)imp + 8L), editor);
        return imp;
    }

    /// <summary>The reactor joins its document's input reactors with its first event.</summary>
    internal static unsafe void AddInputContextEventType(MgInputContextReactorImp* imp, ulong flag)
    {
        // The document is found through the Editor stored in the block, so that root must still be
        // live; each call passes one event flag.
        Module1.zcedAddInputContextReactor(EditorOf(imp, 8L).Document.GetImpObj(), imp, flag);
    }

    /// <summary>Clears an event; with the last one the reactor leaves its document and is freed (returns true).</summary>
    internal static unsafe bool RemoveInputContextEventType(MgInputContextReactorImp* imp, ulong flag)
    {
        // A nonzero result means other event types remain and the reactor stays. Only zero frees
        // the root and the block, and imp must not be used after that.
        if (Module1.zcedRemoveInputContextReactor(EditorOf(imp, 8L).Document.GetImpObj(), imp, flag) != 0)
            return false;
        Module1.EditorRootFree((EditorGcRoot*)((byte*)imp + 8L));
        delete(imp);
        return true;
    }

    internal static unsafe MgPointMonitorImp* ConstructPointMonitor(MgPointMonitorImp* imp, Editor editor)
    {
        *(ZcEdInputPointMonitorVtbl**)imp = Module1.PointMonitorVtbl();
        // The handler root at 8 and the Editor at 12 are set before the monitor is registered, so
        // the first callback finds both.
        Module1.PointMonitorRootInit((PointMonitorGcRoot*)((byte*)imp + 8L));
        Module1.EditorRootInit((EditorGcRoot*)((byte*)imp + 12L), editor);
        Module1.zcedAddPointMonitor(editor.Document.GetImpObj(), imp);
        return imp;
    }

    internal static unsafe void AddPointMonitorHandler(MgPointMonitorImp* imp, PointMonitorEventHandler handler) => Module1.AddPointMonitorHandler(imp, handler);

    internal static unsafe void DestroyPointMonitor(MgPointMonitorImp* imp)
    {
        // Unregisters first, while the Editor at 12 is still readable and before the roots are
        // freed, so the host stops calling into a block about to be deleted.
        Module1.zcedRemovePointMonitor(EditorOf(imp, 12L).Document.GetImpObj(), imp);
        Module1.PointMonitorRootFree((PointMonitorGcRoot*)((byte*)imp + 8L));
        Module1.EditorRootFree((EditorGcRoot*)((byte*)imp + 12L));
        delete(imp);
    }

    internal static unsafe MgPointFilterImp* ConstructPointFilter(MgPointFilterImp* imp, Editor editor)
    {
        *(ZcEdInputPointFilterVtbl**)imp = Module1.PointFilterVtbl();
        Module1.PointFilterRootInit(imp);
        Module1.EditorRootInit((EditorGcRoot*)((byte*)imp + 12L), editor);
        // A filter is registered at once, like a point monitor.
        Module1.zcedAddPointFilter(editor.Document.GetImpObj(), imp);
        return imp;
    }

    internal static unsafe void DestroyPointFilter(MgPointFilterImp* imp)
    {
        // Same teardown order as DestroyPointMonitor: unregister, free both roots, then delete the
        // block.
        Module1.zcedRemovePointFilter(EditorOf(imp, 12L).Document.GetImpObj(), imp);
        Module1.PointFilterRootFree(imp);
        Module1.EditorRootFree((EditorGcRoot*)((byte*)imp + 12L));
        delete(imp);
    }
}

/// <summary>Copies of the host's native arrays.</summary>
internal static class NativeHelpers
{
    /// <summary>A point array: data pointer, then the length at 8.</summary>
    internal static unsafe Point3d[] ToPoint3dArray(NativePoint3dArray* points)
    {
        // A null array gives an empty result.
        if (points == null)
            return new Point3d[0];
        ZcGePoint3d* data = *(ZcGePoint3d**)points;
        // The count is read as an int at offset 8; with a count of 2, the first two points at data
        // are copied.
        Point3d[] result = new Point3d[*(int*)((byte*)points + 8L)];
        for (int i = 0; i < result.Length; i++)
            result[i] = new Point3d(data[i].x, data[i].y, data[i].z);
        return result;
    }
}
