/*
 * Gives one document's editor its user-input surface: prompt methods for points, angles,
 * distances, numbers, strings, keywords, entities, corners and drags, plus selection shortcuts,
 * file-name prompts and a set of events. Most Get methods wrap a message in an options object,
 * pass it to DoPrompt and cast the returned PromptResult to the specific result type. The
 * selection shortcuts forward to overloads that take a SelectionFilter. Each event keeps its
 * handlers in a private multicast delegate. The first subscriber registers the event's bit flag
 * through addEventType, which builds the native input-context reactor on first need, and removing
 * the last subscriber hands the same flag to removeEventType. PointFilter and PointMonitor instead
 * own separate native objects, created on first add and destroyed when removal reports success.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Internal;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.EditorInput
{
    [Wrapper("AcEditor")]
    public sealed partial class Editor : MarshalByRefObject
    {
        /// <summary>
        /// Null until the first subscription to any event whose accessor calls addEventType. After
        /// that, every such event adds and removes its own flag on this one reactor rather than
        /// getting an object of its own.
        /// </summary>
        unsafe private MgInputContextReactorImp* mInputContextReactor;
        /// <summary>
        /// Backs only the PointMonitor event. The first add creates it, and it is reset to null
        /// when removal succeeds, so a later add builds a fresh monitor instead of reusing a
        /// destroyed one.
        /// </summary>
        unsafe private MgPointMonitorImp* mPointMonitor;
        /// <summary>
        /// Set once by the constructor and never reassigned in this code; the Document property
        /// hands back this same instance.
        /// </summary>
        private Document m_doc;

        /// <summary>
        /// Internal, so only this assembly creates editors. Both native pointers start null because
        /// they are built lazily, the first time a subscriber needs them.
        /// </summary>
        unsafe internal Editor(Document doc)
        {
            this.m_doc = doc;
            this.mInputContextReactor = null;
            this.mPointMonitor = null;
        }

        /// <summary>
        /// Creates the reactor if needed, then registers one flag on it. Allocation and
        /// construction are separate steps: ManagedHeapTools.@new supplies raw memory, and
        /// ConstructInputContextReactor builds the reactor there with this editor passed in. If
        /// construction throws, the catch frees the raw block and rethrows. The field therefore
        /// stays null, and the next subscription retries from the start rather than keeping a
        /// half-built object.
        /// </summary>
        unsafe private void addEventType(ulong flag)
        {
            if (this.mInputContextReactor == null)
            {
                MgInputContextReactorImp* imp1 = (MgInputContextReactorImp*)ManagedHeapTools.@new(12);
                try
                {
                    MgInputContextReactorImp* imp2;
                    if (imp1 == null)
                    {
                        imp2 = null;
                    }
                    else
                    {
                        imp2 = ManagedHeapTools.ConstructInputContextReactor(imp1, this);
                    }
                    // Assigned only after construction returns, so a throw above never leaves the
                    // field pointing at unconstructed memory.
                    this.mInputContextReactor = imp2;
                }
                catch
                {
                    // Only the raw block from @new is freed here; nothing has been stored in the
                    // field yet, so there is nothing else to undo.
                    if (imp1 != null)
                    {
                        ManagedHeapTools.delete(imp1);
                    }
                    throw;
                }
            }
            // Reached on every call, whether the reactor was built just now or already existed.
            // Each accessor calls this only while its own delegate field is still null, so a flag
            // is normally added once per switch from zero subscribers to one.
            ManagedHeapTools.AddInputContextEventType(this.mInputContextReactor, flag);
        }

        /// <summary>
        /// Calls the stored delegate with this editor as sender, running handlers in the order they
        /// subscribed; with no subscribers the field is null and nothing happens. An exception
        /// thrown by a handler leaves this method and skips the handlers after it. The other Fire
        /// methods below follow the same shape.
        /// </summary>
        internal void FireDragging(DraggingEventArgs e)
        {
            if (this.mEDragging != null)
            {
                this.mEDragging(this, e);
            }
        }

        /// <summary>
        /// Reaches handlers only while DraggingEnded has subscribers, which is also the period
        /// during which its flag 0x20000000 stays registered on the reactor.
        /// </summary>
        internal void FireDraggingEnded(DraggingEndedEventArgs e)
        {
            if (this.mEDraggingEnded != null)
            {
                this.mEDraggingEnded(this, e);
            }
        }

        /// <summary>
        /// Takes a plain EventArgs, since EnteringQuiescentState uses the general EventHandler type
        /// rather than a custom handler.
        /// </summary>
        internal void FireEnteringQuiescentState(EventArgs e)
        {
            if (this.mEEnteringQuiescentState != null)
            {
                this.mEEnteringQuiescentState(this, e);
            }
        }

        /// <summary>
        /// The counterpart of FireEnteringQuiescentState, also typed with plain EventArgs, but it
        /// feeds its own delegate field and flag.
        /// </summary>
        internal void FireLeavingQuiescentState(EventArgs e)
        {
            if (this.mELeavingQuiescentState != null)
            {
                this.mELeavingQuiescentState(this, e);
            }
        }

        /// <summary>
        /// FirePromptedForAngle, FirePromptedForDistance and FirePromptedForDouble all take
        /// PromptDoubleResultEventArgs. What keeps them apart is which delegate field each one
        /// invokes, not the argument type.
        /// </summary>
        internal void FirePromptedForAngle(PromptDoubleResultEventArgs e)
        {
            if (this.mEPromptedForAngle != null)
            {
                this.mEPromptedForAngle(this, e);
            }
        }

        /// <summary>
        /// Shares PromptPointResultEventArgs with FirePromptedForPoint. A handler attached to
        /// PromptedForPoint never sees corner results, because the two use separate fields.
        /// </summary>
        internal void FirePromptedForCorner(PromptPointResultEventArgs e)
        {
            if (this.mEPromptedForCorner != null)
            {
                this.mEPromptedForCorner(this, e);
            }
        }

        /// <summary>
        /// Invokes only PromptedForDistance handlers, even though the argument type is the same as
        /// the angle and double variants.
        /// </summary>
        internal void FirePromptedForDistance(PromptDoubleResultEventArgs e)
        {
            if (this.mEPromptedForDistance != null)
            {
                this.mEPromptedForDistance(this, e);
            }
        }

        /// <summary>
        /// Invokes only PromptedForDouble handlers; its delegate is set while flag 0x200000 is
        /// registered.
        /// </summary>
        internal void FirePromptedForDouble(PromptDoubleResultEventArgs e)
        {
            if (this.mEPromptedForDouble != null)
            {
                this.mEPromptedForDouble(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptedForEntity handlers with PromptEntityResultEventArgs; the nested-entity
        /// variant has its own argument type and field.
        /// </summary>
        internal void FirePromptedForEntity(PromptEntityResultEventArgs e)
        {
            if (this.mEPromptedForEntity != null)
            {
                this.mEPromptedForEntity(this, e);
            }
        }

        /// <summary>
        /// The only Prompted method with an integer-specific result argument type; it pairs with
        /// the PromptedForInteger field.
        /// </summary>
        internal void FirePromptedForInteger(PromptIntegerResultEventArgs e)
        {
            if (this.mEPromptedForInteger != null)
            {
                this.mEPromptedForInteger(this, e);
            }
        }

        /// <summary>
        /// Uses PromptStringResultEventArgs, the same type as FirePromptedForString. Keyword
        /// handlers and string handlers are still kept in separate fields.
        /// </summary>
        internal void FirePromptedForKeyword(PromptStringResultEventArgs e)
        {
            if (this.mEPromptedForKeyword != null)
            {
                this.mEPromptedForKeyword(this, e);
            }
        }

        /// <summary>
        /// Feeds PromptedForNestedEntity, whose flag 0x2000000 sits one bit above
        /// PromptingForNestedEntity's.
        /// </summary>
        internal void FirePromptedForNestedEntity(PromptNestedEntityResultEventArgs e)
        {
            if (this.mEPromptedForNestedEntity != null)
            {
                this.mEPromptedForNestedEntity(this, e);
            }
        }

        /// <summary>
        /// Feeds PromptedForPoint, whose flag 2 is the bit right above PromptingForPoint's 1.
        /// </summary>
        internal void FirePromptedForPoint(PromptPointResultEventArgs e)
        {
            if (this.mEPromptedForPoint != null)
            {
                this.mEPromptedForPoint(this, e);
            }
        }

        /// <summary>
        /// Feeds PromptedForSelection. Its argument type is separate from the SelectionAdded and
        /// SelectionRemoved argument types.
        /// </summary>
        internal void FirePromptedForSelection(PromptSelectionResultEventArgs e)
        {
            if (this.mEPromptedForSelection != null)
            {
                this.mEPromptedForSelection(this, e);
            }
        }

        /// <summary>
        /// Feeds PromptedForString; a keyword prompt does not reach these handlers through this
        /// method.
        /// </summary>
        internal void FirePromptedForString(PromptStringResultEventArgs e)
        {
            if (this.mEPromptedForString != null)
            {
                this.mEPromptedForString(this, e);
            }
        }

        /// <summary>
        /// Feeds PromptForEntityEnding, whose flag 0x2000000000 is above 32 bits. That is one
        /// reason addEventType takes a ulong.
        /// </summary>
        internal void FirePromptForEntityEnding(PromptForEntityEndingEventArgs e)
        {
            if (this.mEPromptForEntityEnding != null)
            {
                this.mEPromptForEntityEnding(this, e);
            }
        }

        /// <summary>
        /// Feeds PromptForSelectionEnding, registered under 0x1000000000, one bit below the
        /// entity-ending flag.
        /// </summary>
        internal void FirePromptForSelectionEnding(PromptForSelectionEndingEventArgs e)
        {
            if (this.mEPromptForSelectionEnding != null)
            {
                this.mEPromptForSelectionEnding(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForAngle handlers with PromptAngleOptionsEventArgs, so they see the
        /// angle options rather than a result.
        /// </summary>
        internal void FirePromptingForAngle(PromptAngleOptionsEventArgs e)
        {
            if (this.mEPromptingForAngle != null)
            {
                this.mEPromptingForAngle(this, e);
            }
        }

        /// <summary>
        /// Uses PromptPointOptionsEventArgs, the same argument type as FirePromptingForPoint, but
        /// it invokes the corner field only.
        /// </summary>
        internal void FirePromptingForCorner(PromptPointOptionsEventArgs e)
        {
            if (this.mEPromptingForCorner != null)
            {
                this.mEPromptingForCorner(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForDistance handlers; its flag 0x10 is one bit below
        /// PromptedForDistance's 0x20.
        /// </summary>
        internal void FirePromptingForDistance(PromptDistanceOptionsEventArgs e)
        {
            if (this.mEPromptingForDistance != null)
            {
                this.mEPromptingForDistance(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForDouble handlers; its flag is 0x100000.
        /// </summary>
        internal void FirePromptingForDouble(PromptDoubleOptionsEventArgs e)
        {
            if (this.mEPromptingForDouble != null)
            {
                this.mEPromptingForDouble(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForEntity handlers; its flag is 0x400000.
        /// </summary>
        internal void FirePromptingForEntity(PromptEntityOptionsEventArgs e)
        {
            if (this.mEPromptingForEntity != null)
            {
                this.mEPromptingForEntity(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForInteger handlers; its flag is 0x10000.
        /// </summary>
        internal void FirePromptingForInteger(PromptIntegerOptionsEventArgs e)
        {
            if (this.mEPromptingForInteger != null)
            {
                this.mEPromptingForInteger(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForKeyword handlers with PromptKeywordOptionsEventArgs. The result side
        /// of keyword prompts uses the string result argument type instead.
        /// </summary>
        internal void FirePromptingForKeyword(PromptKeywordOptionsEventArgs e)
        {
            if (this.mEPromptingForKeyword != null)
            {
                this.mEPromptingForKeyword(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForNestedEntity handlers; its flag is 0x1000000.
        /// </summary>
        internal void FirePromptingForNestedEntity(PromptNestedEntityOptionsEventArgs e)
        {
            if (this.mEPromptingForNestedEntity != null)
            {
                this.mEPromptingForNestedEntity(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForPoint handlers, which is registered under flag 1, the lowest bit
        /// used here.
        /// </summary>
        internal void FirePromptingForPoint(PromptPointOptionsEventArgs e)
        {
            if (this.mEPromptingForPoint != null)
            {
                this.mEPromptingForPoint(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForSelection handlers; its flag is 0x4000000.
        /// </summary>
        internal void FirePromptingForSelection(PromptSelectionOptionsEventArgs e)
        {
            if (this.mEPromptingForSelection != null)
            {
                this.mEPromptingForSelection(this, e);
            }
        }

        /// <summary>
        /// Invokes PromptingForString handlers; its flag 0x1000 is one bit below
        /// PromptedForString's 0x2000.
        /// </summary>
        internal void FirePromptingForString(PromptStringOptionsEventArgs e)
        {
            if (this.mEPromptingForString != null)
            {
                this.mEPromptingForString(this, e);
            }
        }

        /// <summary>
        /// Invokes SelectionAdded handlers, registered under 0x100000000, the first flag here that
        /// does not fit in 32 bits.
        /// </summary>
        internal void FireSelectionAdded(SelectionAddedEventArgs e)
        {
            if (this.mESelectionAdded != null)
            {
                this.mESelectionAdded(this, e);
            }
        }

        /// <summary>
        /// Invokes SelectionRemoved handlers, registered under 0x200000000.
        /// </summary>
        internal void FireSelectionRemoved(SelectionRemovedEventArgs e)
        {
            if (this.mESelectionRemoved != null)
            {
                this.mESelectionRemoved(this, e);
            }
        }

        /// <summary>
        /// Invokes Rollover handlers, registered under 0x4000000000, the highest flag in this file.
        /// </summary>
        internal void FireRollover(RolloverEventArgs e)
        {
            if (this.mERollover != null)
            {
                this.mERollover(this, e);
            }
        }

        /// <summary>
        /// Packs the selection, message and callback into PromptDragOptions and defers to the
        /// options overload, so both overloads take the same path.
        /// </summary>
        public PromptPointResult Drag(SelectionSet selection, string message, DragCallback callback)
        {
            return this.Drag(new PromptDragOptions(selection, message, callback));
        }

        /// <summary>
        /// The drag runs through this editor's DoPrompt, as the other prompts do.
        /// </summary>
        public PromptPointResult Drag(PromptDragOptions options)
        {
            // This cast is checked at run time: if DoPrompt returns a PromptResult of another
            // type, an InvalidCastException is thrown.
            return (PromptPointResult)this.DoPrompt(options);
        }

        /// <summary>
        /// Each string-only overload like this builds default options that carry just the message.
        /// Callers who need more settings build the options themselves and call the options
        /// overload.
        /// </summary>
        public PromptDoubleResult GetAngle(string message)
        {
            return this.GetAngle(new PromptAngleOptions(message));
        }

        /// <summary>
        /// GetAngle, GetDistance and GetDouble all cast to PromptDoubleResult. They differ only in
        /// which options type DoPrompt receives.
        /// </summary>
        public PromptDoubleResult GetAngle(PromptAngleOptions options)
        {
            return (PromptDoubleResult)this.DoPrompt(options);
        }

        /// <summary>
        /// Passes basePoint together with the message into PromptCornerOptions.
        /// </summary>
        public PromptPointResult GetCorner(string message, Point3d basePoint)
        {
            return this.GetCorner(new PromptCornerOptions(message, basePoint));
        }

        /// <summary>
        /// Shares PromptPointResult with GetPoint and Drag, so the same result-handling code can
        /// serve all three.
        /// </summary>
        public PromptPointResult GetCorner(PromptCornerOptions options)
        {
            return (PromptPointResult)this.DoPrompt(options);
        }

        /// <summary>
        /// Uses default PromptDistanceOptions with only the message set.
        /// </summary>
        public PromptDoubleResult GetDistance(string message)
        {
            return this.GetDistance(new PromptDistanceOptions(message));
        }

        /// <summary>
        /// The result is a PromptDoubleResult, the same as for angles and plain numbers.
        /// </summary>
        public PromptDoubleResult GetDistance(PromptDistanceOptions options)
        {
            return (PromptDoubleResult)this.DoPrompt(options);
        }

        /// <summary>
        /// Uses default PromptDoubleOptions with only the message set.
        /// </summary>
        public PromptDoubleResult GetDouble(string message)
        {
            return this.GetDouble(new PromptDoubleOptions(message));
        }

        public PromptDoubleResult GetDouble(PromptDoubleOptions options)
        {
            return (PromptDoubleResult)this.DoPrompt(options);
        }

        /// <summary>
        /// Uses default PromptEntityOptions with only the message set.
        /// </summary>
        public PromptEntityResult GetEntity(string message)
        {
            return this.GetEntity(new PromptEntityOptions(message));
        }

        /// <summary>
        /// Casts to PromptEntityResult; nested-entity prompts go through GetNestedEntity and a
        /// different result type.
        /// </summary>
        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            return (PromptEntityResult)this.DoPrompt(options);
        }

        /// <summary>
        /// Uses default PromptIntegerOptions with only the message set.
        /// </summary>
        public PromptIntegerResult GetInteger(string message)
        {
            return this.GetInteger(new PromptIntegerOptions(message));
        }

        public PromptIntegerResult GetInteger(PromptIntegerOptions options)
        {
            return (PromptIntegerResult)this.DoPrompt(options);
        }

        /// <summary>
        /// Each keyword string goes into all three string arguments of Keywords.Add, followed by
        /// two true flags. Example: GetKeywords("Pick", "Yes", "No") adds "Yes" and then "No" in
        /// that order. With no keywords the loop does not run and the options go out with an empty
        /// Keywords collection. An explicitly passed null array throws NullReferenceException at
        /// globalKeywords.Length.
        /// </summary>
        public PromptResult GetKeywords(string message, params string[] globalKeywords)
        {
            PromptKeywordOptions options = new PromptKeywordOptions(message);
            for (int i = 0; i < globalKeywords.Length; i++)
            {
                string str = globalKeywords[i];
                options.Keywords.Add(str, str, str, true, true);
            }
            return this.GetKeywords(options);
        }

        /// <summary>
        /// No cast here. Keyword and string prompts return DoPrompt's PromptResult unchanged.
        /// </summary>
        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            return this.DoPrompt(options);
        }

        /// <summary>
        /// Uses default PromptNestedEntityOptions with only the message set.
        /// </summary>
        public PromptNestedEntityResult GetNestedEntity(string message)
        {
            return this.GetNestedEntity(new PromptNestedEntityOptions(message));
        }

        public PromptNestedEntityResult GetNestedEntity(PromptNestedEntityOptions options)
        {
            return (PromptNestedEntityResult)this.DoPrompt(options);
        }

        /// <summary>
        /// Uses default PromptPointOptions with only the message set.
        /// </summary>
        public PromptPointResult GetPoint(string message)
        {
            return this.GetPoint(new PromptPointOptions(message));
        }

        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            return (PromptPointResult)this.DoPrompt(options);
        }

        /// <summary>
        /// Forwards with a null second argument to the two-argument GetSelection.
        /// </summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions options)
        {
            return this.GetSelection(options, null);
        }

        /// <summary>
        /// The cast makes null bind to the one-parameter overload that accepts a SelectionFilter,
        /// not to GetSelection(PromptSelectionOptions).
        /// </summary>
        public PromptSelectionResult GetSelection()
        {
            return this.GetSelection((SelectionFilter)null);
        }

        /// <summary>
        /// Uses default PromptStringOptions with only the message set.
        /// </summary>
        public PromptResult GetString(string message)
        {
            return this.GetString(new PromptStringOptions(message));
        }

        public PromptResult GetString(PromptStringOptions options)
        {
            return this.DoPrompt(options);
        }

        public void Regen()
        {
        }

        /// <summary>
        /// As with GetSelection, the cast selects the SelectionFilter overload for the null
        /// argument.
        /// </summary>
        public PromptSelectionResult SelectAll()
        {
            return this.SelectAll((SelectionFilter)null);
        }

        /// <summary>
        /// Passes a null filter to the two-argument overload.
        /// </summary>
        public PromptSelectionResult SelectCrossingPolygon(Point3dCollection polygon)
        {
            return this.SelectCrossingPolygon(polygon, null);
        }

        /// <summary>
        /// Always passes false as the fourth argument; callers who need another value call the
        /// four-argument overload directly.
        /// </summary>
        public PromptSelectionResult SelectCrossingWindow(Point3d pt1, Point3d pt2, SelectionFilter filter)
        {
            return this.SelectCrossingWindow(pt1, pt2, filter, false);
        }

        /// <summary>
        /// Uses both defaults at once: a null filter and false.
        /// </summary>
        public PromptSelectionResult SelectCrossingWindow(Point3d pt1, Point3d pt2)
        {
            return this.SelectCrossingWindow(pt1, pt2, null, false);
        }

        /// <summary>
        /// Passes a null filter to the two-argument overload.
        /// </summary>
        public PromptSelectionResult SelectFence(Point3dCollection fence)
        {
            return this.SelectFence(fence, null);
        }

        /// <summary>
        /// Passes a null filter to the three-argument overload.
        /// </summary>
        public PromptSelectionResult SelectWindow(Point3d pt1, Point3d pt2)
        {
            return this.SelectWindow(pt1, pt2, null);
        }

        /// <summary>
        /// Passes a null filter to the two-argument overload.
        /// </summary>
        public PromptSelectionResult SelectWindowPolygon(Point3dCollection polygon)
        {
            return this.SelectWindowPolygon(polygon, null);
        }

        /// <summary>
        /// Bypasses DoPrompt. The options object produces the result itself through DoIt, and no
        /// editor state is used. A null options argument throws NullReferenceException.
        /// </summary>
        public PromptFileNameResult GetFileNameForOpen(PromptOpenFileOptions options)
        {
            return options.DoIt();
        }

        /// <summary>
        /// Builds PromptOpenFileOptions from the message and follows the DoIt path above.
        /// </summary>
        public PromptFileNameResult GetFileNameForOpen(string message)
        {
            return this.GetFileNameForOpen(new PromptOpenFileOptions(message));
        }

        /// <summary>
        /// Same shape as GetFileNameForOpen, using the save options type.
        /// </summary>
        public PromptFileNameResult GetFileNameForSave(PromptSaveFileOptions options)
        {
            return options.DoIt();
        }

        /// <summary>
        /// Builds PromptSaveFileOptions from the message and follows the DoIt path above.
        /// </summary>
        public PromptFileNameResult GetFileNameForSave(string message)
        {
            return this.GetFileNameForSave(new PromptSaveFileOptions(message));
        }

        public int InitCommandVersion(int nVersion)
        {
            throw new NotSupportedException();
        }

        public int GetCommandVersion()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Windows Forms counterpart of the WPF overload below.
        /// </summary>
        public EditorUserInteraction StartUserInteraction(Control modalForm)
        {
            return new EditorUserInteraction(this, modalForm);
        }

        /// <summary>
        /// Each call returns a new EditorUserInteraction bound to this editor and the given window.
        /// This method keeps no reference to it, so the caller owns it.
        /// </summary>
        public EditorUserInteraction StartUserInteraction(Window window)
        {
            return new EditorUserInteraction(this, window);
        }

        /// <summary>
        /// Turns the ids into a SelectionSet with SelectionSet.FromObjectIds, then hands that set
        /// to the SelectionSet overload.
        /// </summary>
        public void SetImpliedSelection(ObjectId[] selectedObjects)
        {
            SelectionSet set = SelectionSet.FromObjectIds(selectedObjects);
            this.SetImpliedSelection(set);
        }

        #region Data

        /// <summary>
        /// These fields are the backing multicast delegates for the events below. Null means no
        /// subscribers, and the event accessors rely on that null check to decide when to add or
        /// remove each event's flag on the reactor.
        /// </summary>
        private EventHandler mEEnteringQuiescentState;
        private EventHandler mELeavingQuiescentState;
        private PromptDoubleResultEventHandler mEPromptedForAngle;
        private PromptPointResultEventHandler mEPromptedForCorner;
        private PromptDoubleResultEventHandler mEPromptedForDistance;
        private PromptDoubleResultEventHandler mEPromptedForDouble;
        private PromptEntityResultEventHandler mEPromptedForEntity;
        private PromptIntegerResultEventHandler mEPromptedForInteger;
        private PromptStringResultEventHandler mEPromptedForKeyword;
        private PromptNestedEntityResultEventHandler mEPromptedForNestedEntity;
        private PromptPointResultEventHandler mEPromptedForPoint;
        private PromptSelectionResultEventHandler mEPromptedForSelection;
        private PromptStringResultEventHandler mEPromptedForString;
        private PromptForEntityEndingEventHandler mEPromptForEntityEnding;
        private PromptForSelectionEndingEventHandler mEPromptForSelectionEnding;
        private PromptAngleOptionsEventHandler mEPromptingForAngle;
        private PromptPointOptionsEventHandler mEPromptingForCorner;
        private PromptDistanceOptionsEventHandler mEPromptingForDistance;
        private PromptDoubleOptionsEventHandler mEPromptingForDouble;
        private PromptEntityOptionsEventHandler mEPromptingForEntity;
        private PromptIntegerOptionsEventHandler mEPromptingForInteger;
        private PromptKeywordOptionsEventHandler mEPromptingForKeyword;
        private PromptNestedEntityOptionsEventHandler mEPromptingForNestedEntity;
        private PromptPointOptionsEventHandler mEPromptingForPoint;
        private PromptSelectionOptionsEventHandler mEPromptingForSelection;
        private PromptStringOptionsEventHandler mEPromptingForString;
        private SelectionAddedEventHandler mESelectionAdded;
        private SelectionRemovedEventHandler mESelectionRemoved;
        private DraggingEventHandler mEDragging;
        private DraggingEndedEventHandler mEDraggingEnded;
        private RolloverEventHandler mERollover;

        #endregion

        #region Properties

        /// <summary>
        /// Returns the same instance that was passed to the internal constructor.
        /// </summary>
        public Document Document
        {
            get
            {
                return this.m_doc;
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// Custom accessors. Add registers flag 0x40000000 only while the delegate is still null,
        /// meaning for the first subscriber, and then combines. Remove takes the handler out first
        /// and, if none are left, unregisters the flag. Example: subscribing A then B calls
        /// addEventType once. Removing B leaves A, so the flag stays. Removing A then calls
        /// removeEventType.
        /// </summary>
        public event EventHandler EnteringQuiescentState
        {
            add
            {
                // Checked before Combine, because once Combine has run the field is no longer null
                // and the first subscriber could not be detected.
                if (this.mEEnteringQuiescentState == null)
                {
                    this.addEventType(0x40000000);
                }
                this.mEEnteringQuiescentState = (EventHandler)Delegate.Combine(this.mEEnteringQuiescentState, value);
            }
            remove
            {
                // Delegate.Remove drops the last matching occurrence, so a handler added twice
                // must be removed twice before the field becomes null and the flag is released.
                this.mEEnteringQuiescentState = (EventHandler)Delegate.Remove(this.mEEnteringQuiescentState, value);
                if (this.mEEnteringQuiescentState == null)
                {
                    this.removeEventType(0x40000000);
                }
            }
        }

        /// <summary>
        /// Same pattern with flag 0x80000000, the bit right above EnteringQuiescentState's. It
        /// still fits in 32 bits, unlike the flags from SelectionAdded onward.
        /// </summary>
        public event EventHandler LeavingQuiescentState
        {
            add
            {
                if (this.mELeavingQuiescentState == null)
                {
                    this.addEventType(0x80000000);
                }
                this.mELeavingQuiescentState = (EventHandler)Delegate.Combine(this.mELeavingQuiescentState, value);
            }
            remove
            {
                this.mELeavingQuiescentState = (EventHandler)Delegate.Remove(this.mELeavingQuiescentState, value);
                if (this.mELeavingQuiescentState == null)
                {
                    this.removeEventType(0x80000000);
                }
            }
        }

        /// <summary>
        /// Does not use the shared reactor or a managed delegate field; Module1 holds the handlers
        /// against a native filter. The first add constructs the filter in memory from
        /// ManagedHeapTools.@new, with this editor passed in. Remove destroys the filter and clears
        /// the field only when RemovePointFilterHandler returns true. A remove while no filter
        /// exists does nothing.
        /// </summary>
        unsafe public event PointFilterEventHandler PointFilter
        {
            add
            {
                if (this.mPointFilter == null)
                {
                    this.mPointFilter = ManagedHeapTools.ConstructPointFilter((MgPointFilterImp*)ManagedHeapTools.@new(0x10), this);
                }
                // Runs on every add, whether or not the filter was created just now.
                Module1.AddPointFilterHandler(this.mPointFilter, value);
            }
            remove
            {
                if (this.mPointFilter != null && Module1.RemovePointFilterHandler(this.mPointFilter, value))
                {
                    // The pointer is destroyed and then nulled in that order, so the next add sees
                    // null and builds a new filter.
                    ManagedHeapTools.DestroyPointFilter(this.mPointFilter);
                    this.mPointFilter = null;
                }
            }
        }

        /// <summary>
        /// Uses the same allocate, construct, free-on-throw steps as addEventType, but for a
        /// separate native monitor. Handlers are added through ManagedHeapTools and removed through
        /// Module1.
        /// </summary>
        unsafe public event PointMonitorEventHandler PointMonitor
        {
            add
            {
                if (this.mPointMonitor == null)
                {
                    MgPointMonitorImp* imp1 = (MgPointMonitorImp*)ManagedHeapTools.@new(0x10);
                    try
                    {
                        MgPointMonitorImp* imp2;
                        if (imp1 == null)
                        {
                            imp2 = null;
                        }
                        else
                        {
                            imp2 = ManagedHeapTools.ConstructPointMonitor(imp1, this);
                        }
                        // Stored only after construction succeeds; if construction throws, the
                        // catch below frees the block and the field stays null.
                        this.mPointMonitor = imp2;
                    }
                    catch
                    {
                        if (imp1 != null)
                        {
                            ManagedHeapTools.delete(imp1);
                        }
                        throw;
                    }
                }
                // Reached on every add, with the monitor either just built or already present.
                ManagedHeapTools.AddPointMonitorHandler(this.mPointMonitor, value);
            }
            remove
            {
                // The monitor goes when its last handler does.
                if (this.mPointMonitor != null && Module1.RemovePointMonitorHandler(this.mPointMonitor, value))
                {
                    // Clearing the field right after destroying it lets a later add rebuild the
                    // monitor from scratch.
                    ManagedHeapTools.DestroyPointMonitor(this.mPointMonitor);
                    this.mPointMonitor = null;
                }
            }
        }

        /// <summary>
        /// Flag 8, one bit above PromptingForAngle's 4. Every Prompting/Prompted pair in this file
        /// uses two adjacent bits, with the lower bit on the Prompting side. Because every event
        /// here has its own bit, registering one event never changes another event's registration.
        /// </summary>
        public event PromptDoubleResultEventHandler PromptedForAngle
        {
            add
            {
                if (this.mEPromptedForAngle == null)
                {
                    this.addEventType(8);
                }
                this.mEPromptedForAngle = (PromptDoubleResultEventHandler)Delegate.Combine(this.mEPromptedForAngle, value);
            }
            remove
            {
                this.mEPromptedForAngle = (PromptDoubleResultEventHandler)Delegate.Remove(this.mEPromptedForAngle, value);
                if (this.mEPromptedForAngle == null)
                {
                    this.removeEventType(8);
                }
            }
        }

        /// <summary>
        /// Flag 0x200, paired with PromptingForCorner's 0x100.
        /// </summary>
        public event PromptPointResultEventHandler PromptedForCorner
        {
            add
            {
                if (this.mEPromptedForCorner == null)
                {
                    this.addEventType(0x200);
                }
                this.mEPromptedForCorner = (PromptPointResultEventHandler)Delegate.Combine(this.mEPromptedForCorner, value);
            }
            remove
            {
                this.mEPromptedForCorner = (PromptPointResultEventHandler)Delegate.Remove(this.mEPromptedForCorner, value);
                if (this.mEPromptedForCorner == null)
                {
                    this.removeEventType(0x200);
                }
            }
        }

        /// <summary>
        /// Flag 0x20, paired with PromptingForDistance's 0x10.
        /// </summary>
        public event PromptDoubleResultEventHandler PromptedForDistance
        {
            add
            {
                if (this.mEPromptedForDistance == null)
                {
                    this.addEventType(0x20);
                }
                this.mEPromptedForDistance = (PromptDoubleResultEventHandler)Delegate.Combine(this.mEPromptedForDistance, value);
            }
            remove
            {
                this.mEPromptedForDistance = (PromptDoubleResultEventHandler)Delegate.Remove(this.mEPromptedForDistance, value);
                if (this.mEPromptedForDistance == null)
                {
                    this.removeEventType(0x20);
                }
            }
        }

        /// <summary>
        /// Flag 0x200000, paired with PromptingForDouble's 0x100000.
        /// </summary>
        public event PromptDoubleResultEventHandler PromptedForDouble
        {
            add
            {
                if (this.mEPromptedForDouble == null)
                {
                    this.addEventType(0x200000);
                }
                this.mEPromptedForDouble = (PromptDoubleResultEventHandler)Delegate.Combine(this.mEPromptedForDouble, value);
            }
            remove
            {
                this.mEPromptedForDouble = (PromptDoubleResultEventHandler)Delegate.Remove(this.mEPromptedForDouble, value);
                if (this.mEPromptedForDouble == null)
                {
                    this.removeEventType(0x200000);
                }
            }
        }

        /// <summary>
        /// Flag 0x800000, paired with PromptingForEntity's 0x400000.
        /// </summary>
        public event PromptEntityResultEventHandler PromptedForEntity
        {
            add
            {
                if (this.mEPromptedForEntity == null)
                {
                    this.addEventType(0x800000);
                }
                this.mEPromptedForEntity = (PromptEntityResultEventHandler)Delegate.Combine(this.mEPromptedForEntity, value);
            }
            remove
            {
                this.mEPromptedForEntity = (PromptEntityResultEventHandler)Delegate.Remove(this.mEPromptedForEntity, value);
                if (this.mEPromptedForEntity == null)
                {
                    this.removeEventType(0x800000);
                }
            }
        }

        /// <summary>
        /// Flag 0x20000, paired with PromptingForInteger's 0x10000.
        /// </summary>
        public event PromptIntegerResultEventHandler PromptedForInteger
        {
            add
            {
                if (this.mEPromptedForInteger == null)
                {
                    this.addEventType(0x20000);
                }
                this.mEPromptedForInteger = (PromptIntegerResultEventHandler)Delegate.Combine(this.mEPromptedForInteger, value);
            }
            remove
            {
                this.mEPromptedForInteger = (PromptIntegerResultEventHandler)Delegate.Remove(this.mEPromptedForInteger, value);
                if (this.mEPromptedForInteger == null)
                {
                    this.removeEventType(0x20000);
                }
            }
        }

        /// <summary>
        /// Flag 0x8000, paired with PromptingForKeyword's 0x4000. It shares its handler type with
        /// PromptedForString but keeps a separate field and flag.
        /// </summary>
        public event PromptStringResultEventHandler PromptedForKeyword
        {
            add
            {
                if (this.mEPromptedForKeyword == null)
                {
                    this.addEventType(0x8000);
                }
                this.mEPromptedForKeyword = (PromptStringResultEventHandler)Delegate.Combine(this.mEPromptedForKeyword, value);
            }
            remove
            {
                this.mEPromptedForKeyword = (PromptStringResultEventHandler)Delegate.Remove(this.mEPromptedForKeyword, value);
                if (this.mEPromptedForKeyword == null)
                {
                    this.removeEventType(0x8000);
                }
            }
        }

        /// <summary>
        /// Flag 0x2000000, paired with PromptingForNestedEntity's 0x1000000.
        /// </summary>
        public event PromptNestedEntityResultEventHandler PromptedForNestedEntity
        {
            add
            {
                if (this.mEPromptedForNestedEntity == null)
                {
                    this.addEventType(0x2000000);
                }
                this.mEPromptedForNestedEntity = (PromptNestedEntityResultEventHandler)Delegate.Combine(this.mEPromptedForNestedEntity, value);
            }
            remove
            {
                this.mEPromptedForNestedEntity = (PromptNestedEntityResultEventHandler)Delegate.Remove(this.mEPromptedForNestedEntity, value);
                if (this.mEPromptedForNestedEntity == null)
                {
                    this.removeEventType(0x2000000);
                }
            }
        }

        /// <summary>
        /// Flag 2, paired with PromptingForPoint's 1.
        /// </summary>
        public event PromptPointResultEventHandler PromptedForPoint
        {
            add
            {
                if (this.mEPromptedForPoint == null)
                {
                    this.addEventType(2);
                }
                this.mEPromptedForPoint = (PromptPointResultEventHandler)Delegate.Combine(this.mEPromptedForPoint, value);
            }
            remove
            {
                this.mEPromptedForPoint = (PromptPointResultEventHandler)Delegate.Remove(this.mEPromptedForPoint, value);
                if (this.mEPromptedForPoint == null)
                {
                    this.removeEventType(2);
                }
            }
        }

        /// <summary>
        /// Flag 0x8000000, paired with PromptingForSelection's 0x4000000.
        /// </summary>
        public event PromptSelectionResultEventHandler PromptedForSelection
        {
            add
            {
                if (this.mEPromptedForSelection == null)
                {
                    this.addEventType(0x8000000);
                }
                this.mEPromptedForSelection = (PromptSelectionResultEventHandler)Delegate.Combine(this.mEPromptedForSelection, value);
            }
            remove
            {
                this.mEPromptedForSelection = (PromptSelectionResultEventHandler)Delegate.Remove(this.mEPromptedForSelection, value);
                if (this.mEPromptedForSelection == null)
                {
                    this.removeEventType(0x8000000);
                }
            }
        }

        /// <summary>
        /// Flag 0x2000, paired with PromptingForString's 0x1000.
        /// </summary>
        public event PromptStringResultEventHandler PromptedForString
        {
            add
            {
                if (this.mEPromptedForString == null)
                {
                    this.addEventType(0x2000);
                }
                this.mEPromptedForString = (PromptStringResultEventHandler)Delegate.Combine(this.mEPromptedForString, value);
            }
            remove
            {
                this.mEPromptedForString = (PromptStringResultEventHandler)Delegate.Remove(this.mEPromptedForString, value);
                if (this.mEPromptedForString == null)
                {
                    this.removeEventType(0x2000);
                }
            }
        }

        /// <summary>
        /// Flag 0x2000000000 sits above 32 bits, which addEventType's ulong parameter can carry.
        /// </summary>
        public event PromptForEntityEndingEventHandler PromptForEntityEnding
        {
            add
            {
                if (this.mEPromptForEntityEnding == null)
                {
                    this.addEventType(0x2000000000);
                }
                this.mEPromptForEntityEnding = (PromptForEntityEndingEventHandler)Delegate.Combine(this.mEPromptForEntityEnding, value);
            }
            remove
            {
                this.mEPromptForEntityEnding = (PromptForEntityEndingEventHandler)Delegate.Remove(this.mEPromptForEntityEnding, value);
                if (this.mEPromptForEntityEnding == null)
                {
                    this.removeEventType(0x2000000000);
                }
            }
        }

        /// <summary>
        /// Flag 0x1000000000, one bit below PromptForEntityEnding's flag.
        /// </summary>
        public event PromptForSelectionEndingEventHandler PromptForSelectionEnding
        {
            add
            {
                if (this.mEPromptForSelectionEnding == null)
                {
                    this.addEventType(0x1000000000);
                }
                this.mEPromptForSelectionEnding = (PromptForSelectionEndingEventHandler)Delegate.Combine(this.mEPromptForSelectionEnding, value);
            }
            remove
            {
                this.mEPromptForSelectionEnding = (PromptForSelectionEndingEventHandler)Delegate.Remove(this.mEPromptForSelectionEnding, value);
                if (this.mEPromptForSelectionEnding == null)
                {
                    this.removeEventType(0x1000000000);
                }
            }
        }

        /// <summary>
        /// Flag 4. A subscriber here registers only this flag; PromptedForAngle's 8 stays off until
        /// that event gets its own subscriber.
        /// </summary>
        public event PromptAngleOptionsEventHandler PromptingForAngle
        {
            add
            {
                if (this.mEPromptingForAngle == null)
                {
                    this.addEventType(4);
                }
                this.mEPromptingForAngle = (PromptAngleOptionsEventHandler)Delegate.Combine(this.mEPromptingForAngle, value);
            }
            remove
            {
                this.mEPromptingForAngle = (PromptAngleOptionsEventHandler)Delegate.Remove(this.mEPromptingForAngle, value);
                if (this.mEPromptingForAngle == null)
                {
                    this.removeEventType(4);
                }
            }
        }

        /// <summary>
        /// Flag 0x100. It uses the point options handler type, the same as PromptingForPoint.
        /// </summary>
        public event PromptPointOptionsEventHandler PromptingForCorner
        {
            add
            {
                if (this.mEPromptingForCorner == null)
                {
                    this.addEventType(0x100);
                }
                this.mEPromptingForCorner = (PromptPointOptionsEventHandler)Delegate.Combine(this.mEPromptingForCorner, value);
            }
            remove
            {
                this.mEPromptingForCorner = (PromptPointOptionsEventHandler)Delegate.Remove(this.mEPromptingForCorner, value);
                if (this.mEPromptingForCorner == null)
                {
                    this.removeEventType(0x100);
                }
            }
        }

        /// <summary>
        /// Flag 0x10.
        /// </summary>
        public event PromptDistanceOptionsEventHandler PromptingForDistance
        {
            add
            {
                if (this.mEPromptingForDistance == null)
                {
                    this.addEventType(0x10);
                }
                this.mEPromptingForDistance = (PromptDistanceOptionsEventHandler)Delegate.Combine(this.mEPromptingForDistance, value);
            }
            remove
            {
                this.mEPromptingForDistance = (PromptDistanceOptionsEventHandler)Delegate.Remove(this.mEPromptingForDistance, value);
                if (this.mEPromptingForDistance == null)
                {
                    this.removeEventType(0x10);
                }
            }
        }

        /// <summary>
        /// Flag 0x100000.
        /// </summary>
        public event PromptDoubleOptionsEventHandler PromptingForDouble
        {
            add
            {
                if (this.mEPromptingForDouble == null)
                {
                    this.addEventType(0x100000);
                }
                this.mEPromptingForDouble = (PromptDoubleOptionsEventHandler)Delegate.Combine(this.mEPromptingForDouble, value);
            }
            remove
            {
                this.mEPromptingForDouble = (PromptDoubleOptionsEventHandler)Delegate.Remove(this.mEPromptingForDouble, value);
                if (this.mEPromptingForDouble == null)
                {
                    this.removeEventType(0x100000);
                }
            }
        }

        /// <summary>
        /// Flag 0x400000.
        /// </summary>
        public event PromptEntityOptionsEventHandler PromptingForEntity
        {
            add
            {
                if (this.mEPromptingForEntity == null)
                {
                    this.addEventType(0x400000);
                }
                this.mEPromptingForEntity = (PromptEntityOptionsEventHandler)Delegate.Combine(this.mEPromptingForEntity, value);
            }
            remove
            {
                this.mEPromptingForEntity = (PromptEntityOptionsEventHandler)Delegate.Remove(this.mEPromptingForEntity, value);
                if (this.mEPromptingForEntity == null)
                {
                    this.removeEventType(0x400000);
                }
            }
        }

        /// <summary>
        /// Flag 0x10000.
        /// </summary>
        public event PromptIntegerOptionsEventHandler PromptingForInteger
        {
            add
            {
                if (this.mEPromptingForInteger == null)
                {
                    this.addEventType(0x10000);
                }
                this.mEPromptingForInteger = (PromptIntegerOptionsEventHandler)Delegate.Combine(this.mEPromptingForInteger, value);
            }
            remove
            {
                this.mEPromptingForInteger = (PromptIntegerOptionsEventHandler)Delegate.Remove(this.mEPromptingForInteger, value);
                if (this.mEPromptingForInteger == null)
                {
                    this.removeEventType(0x10000);
                }
            }
        }

        /// <summary>
        /// Flag 0x4000, with handlers typed for PromptKeywordOptionsEventArgs.
        /// </summary>
        public event PromptKeywordOptionsEventHandler PromptingForKeyword
        {
            add
            {
                if (this.mEPromptingForKeyword == null)
                {
                    this.addEventType(0x4000);
                }
                this.mEPromptingForKeyword = (PromptKeywordOptionsEventHandler)Delegate.Combine(this.mEPromptingForKeyword, value);
            }
            remove
            {
                this.mEPromptingForKeyword = (PromptKeywordOptionsEventHandler)Delegate.Remove(this.mEPromptingForKeyword, value);
                if (this.mEPromptingForKeyword == null)
                {
                    this.removeEventType(0x4000);
                }
            }
        }

        /// <summary>
        /// Flag 0x1000000.
        /// </summary>
        public event PromptNestedEntityOptionsEventHandler PromptingForNestedEntity
        {
            add
            {
                if (this.mEPromptingForNestedEntity == null)
                {
                    this.addEventType(0x1000000);
                }
                this.mEPromptingForNestedEntity = (PromptNestedEntityOptionsEventHandler)Delegate.Combine(this.mEPromptingForNestedEntity, value);
            }
            remove
            {
                this.mEPromptingForNestedEntity = (PromptNestedEntityOptionsEventHandler)Delegate.Remove(this.mEPromptingForNestedEntity, value);
                if (this.mEPromptingForNestedEntity == null)
                {
                    this.removeEventType(0x1000000);
                }
            }
        }

        /// <summary>
        /// Flag 1, the lowest bit used by any event here.
        /// </summary>
        public event PromptPointOptionsEventHandler PromptingForPoint
        {
            add
            {
                if (this.mEPromptingForPoint == null)
                {
                    this.addEventType(1);
                }
                this.mEPromptingForPoint = (PromptPointOptionsEventHandler)Delegate.Combine(this.mEPromptingForPoint, value);
            }
            remove
            {
                this.mEPromptingForPoint = (PromptPointOptionsEventHandler)Delegate.Remove(this.mEPromptingForPoint, value);
                if (this.mEPromptingForPoint == null)
                {
                    this.removeEventType(1);
                }
            }
        }

        /// <summary>
        /// Flag 0x4000000.
        /// </summary>
        public event PromptSelectionOptionsEventHandler PromptingForSelection
        {
            add
            {
                if (this.mEPromptingForSelection == null)
                {
                    this.addEventType(0x4000000);
                }
                this.mEPromptingForSelection = (PromptSelectionOptionsEventHandler)Delegate.Combine(this.mEPromptingForSelection, value);
            }
            remove
            {
                this.mEPromptingForSelection = (PromptSelectionOptionsEventHandler)Delegate.Remove(this.mEPromptingForSelection, value);
                if (this.mEPromptingForSelection == null)
                {
                    this.removeEventType(0x4000000);
                }
            }
        }

        /// <summary>
        /// Flag 0x1000.
        /// </summary>
        public event PromptStringOptionsEventHandler PromptingForString
        {
            add
            {
                if (this.mEPromptingForString == null)
                {
                    this.addEventType(0x1000);
                }
                this.mEPromptingForString = (PromptStringOptionsEventHandler)Delegate.Combine(this.mEPromptingForString, value);
            }
            remove
            {
                this.mEPromptingForString = (PromptStringOptionsEventHandler)Delegate.Remove(this.mEPromptingForString, value);
                if (this.mEPromptingForString == null)
                {
                    this.removeEventType(0x1000);
                }
            }
        }

        /// <summary>
        /// Flag 0x100000000 is the first value here that does not fit in 32 bits.
        /// </summary>
        public event SelectionAddedEventHandler SelectionAdded
        {
            add
            {
                if (this.mESelectionAdded == null)
                {
                    this.addEventType(0x100000000);
                }
                this.mESelectionAdded = (SelectionAddedEventHandler)Delegate.Combine(this.mESelectionAdded, value);
            }
            remove
            {
                this.mESelectionAdded = (SelectionAddedEventHandler)Delegate.Remove(this.mESelectionAdded, value);
                if (this.mESelectionAdded == null)
                {
                    this.removeEventType(0x100000000);
                }
            }
        }

        /// <summary>
        /// Flag 0x200000000, one bit above SelectionAdded's. Each has its own delegate, so
        /// subscribing to one does not register the other.
        /// </summary>
        public event SelectionRemovedEventHandler SelectionRemoved
        {
            add
            {
                if (this.mESelectionRemoved == null)
                {
                    this.addEventType(0x200000000);
                }
                this.mESelectionRemoved = (SelectionRemovedEventHandler)Delegate.Combine(this.mESelectionRemoved, value);
            }
            remove
            {
                this.mESelectionRemoved = (SelectionRemovedEventHandler)Delegate.Remove(this.mESelectionRemoved, value);
                if (this.mESelectionRemoved == null)
                {
                    this.removeEventType(0x200000000);
                }
            }
        }

        /// <summary>
        /// Flag 0x10000000. DraggingEnded uses the bit right above it.
        /// </summary>
        public event DraggingEventHandler Dragging
        {
            add
            {
                if (this.mEDragging == null)
                {
                    this.addEventType(0x10000000);
                }
                this.mEDragging = (DraggingEventHandler)Delegate.Combine(this.mEDragging, value);
            }
            remove
            {
                this.mEDragging = (DraggingEventHandler)Delegate.Remove(this.mEDragging, value);
                if (this.mEDragging == null)
                {
                    this.removeEventType(0x10000000);
                }
            }
        }

        /// <summary>
        /// Flag 0x20000000.
        /// </summary>
        public event DraggingEndedEventHandler DraggingEnded
        {
            add
            {
                if (this.mEDraggingEnded == null)
                {
                    this.addEventType(0x20000000);
                }
                this.mEDraggingEnded = (DraggingEndedEventHandler)Delegate.Combine(this.mEDraggingEnded, value);
            }
            remove
            {
                this.mEDraggingEnded = (DraggingEndedEventHandler)Delegate.Remove(this.mEDraggingEnded, value);
                if (this.mEDraggingEnded == null)
                {
                    this.removeEventType(0x20000000);
                }
            }
        }

        /// <summary>
        /// Flag 0x4000000000, the highest bit registered by this class.
        /// </summary>
        public event RolloverEventHandler Rollover
        {
            add
            {
                if (this.mERollover == null)
                {
                    this.addEventType(0x4000000000);
                }
                this.mERollover = (RolloverEventHandler)Delegate.Combine(this.mERollover, value);
            }
            remove
            {
                this.mERollover = (RolloverEventHandler)Delegate.Remove(this.mERollover, value);
                if (this.mERollover == null)
                {
                    this.removeEventType(0x4000000000);
                }
            }
        }

        #endregion
    }
}
