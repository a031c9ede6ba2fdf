/*
 * Bridges host publishing callbacks to .NET events. A Publisher owns up to three native reactors:
 * one for publish progress, one for DWF metadata per sheet and entity, and one for the publish UI.
 * Each reactor is built in unmanaged memory with a reference to the Publisher when its first event
 * gets a subscriber, and is torn down once its event bits are cleared. Each event maps to one bit
 * on one reactor, and the Fire methods raise the matching event with argument objects that hold
 * stored values and raw native pointers. The remaining methods pass sheet lists, plot
 * configurations and strings to host publish and dialog calls.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.PlottingServices;
using System.Collections.Specialized;

namespace EvnoTec.ZaldeLix.Publishing
{
    /// <summary>
    /// Arguments of the BeginAggregation event.
    /// </summary>
    public class BeginAggregationEventArgs : EventArgs
    {
        /// <summary>
        /// Every value is stored exactly as the internal constructor receives it and is exposed
        /// read-only, so nothing is read back from the host later.
        /// </summary>
        private string m_Sdwffilename;
        private string mZwdwfpassword;
        private PlotLogger m_PSplotlogger;
        /// <summary>
        /// This is the raw address of the host's aggregation info, and GetImpObj reinterprets it as
        /// that native type without any null check.
        /// </summary>
        private IntPtr m_IPpPublishAggregationInfo;

        private unsafe ZcPublishAggregationInfo* GetImpObj()
        {
            return (ZcPublishAggregationInfo*)m_IPpPublishAggregationInfo.ToPointer();
        }

        /// <summary>
        /// The password parameter comes before the file name here, the reverse of the property
        /// order, so callers must pass them in this order.
        /// </summary>
        internal BeginAggregationEventArgs(IntPtr publishAggregationInfo, string dwfpassword, string dwffilename, PlotLogger plotlogger)
        {
            mZwdwfpassword = dwfpassword;
            m_Sdwffilename = dwffilename;
            m_PSplotlogger = plotlogger;
            m_IPpPublishAggregationInfo = publishAggregationInfo;
        }

        /// <summary>
        /// This constructor leaves every property null and the native pointer zero.
        /// </summary>
        internal BeginAggregationEventArgs()
        {
        }

        public string DwfFileName
        {
            get { return m_Sdwffilename; }
        }

        public string DwfPassword
        {
            get { return mZwdwfpassword; }
        }

        public PlotLogger PlotLogger
        {
            get { return m_PSplotlogger; }
        }
    }

    /// <summary>
    /// Arguments of the BeginEntity and EndEntity events.
    /// </summary>
    public class PublishEntityEventArgs : EventArgs
    {
        /// <summary>
        /// The entity, logger, cancel state, id and block-layer id are fixed when the object is
        /// built, and no getter re-reads them through the native entity info.
        /// </summary>
        private ObjectId m_OIeffectiveblocklayerid;
        private Entity m_Eentity;
        private bool m_Biscancelled;
        /// <summary>
        /// This is the raw address of the native entity reactor info, cast back by GetImpObj
        /// without any check.
        /// </summary>
        private IntPtr m_IPpDMMEntityReactorInfo;
        private PlotLogger m_PLplotlogger;
        private string m_Suniqueentityid;

        private unsafe ZcDMMEntityReactorInfo* GetImpObj()
        {
            return (ZcDMMEntityReactorInfo*)m_IPpDMMEntityReactorInfo.ToPointer();
        }

        internal PublishEntityEventArgs(IntPtr dmmEntityReactorInfo, Entity entity, PlotLogger plotlogger, bool iscancelled, string uniqueentityid, ObjectId effectiveblocklayerid)
        {
            m_Eentity = entity;
            m_PLplotlogger = plotlogger;
            m_Biscancelled = iscancelled;
            m_Suniqueentityid = uniqueentityid;
            m_OIeffectiveblocklayerid = effectiveblocklayerid;
            m_IPpDMMEntityReactorInfo = dmmEntityReactorInfo;
        }

        /// <summary>
        /// This constructor leaves the references null, IsCancelled false and EffectiveBlockLayerId
        /// at the default ObjectId.
        /// </summary>
        internal PublishEntityEventArgs()
        {
        }

        public ObjectId EffectiveBlockLayerId
        {
            get { return m_OIeffectiveblocklayerid; }
        }

        public Entity Entity
        {
            get { return m_Eentity; }
        }

        /// <summary>
        /// This is the value given at construction, and there is no setter through which a handler
        /// could change it.
        /// </summary>
        public bool IsCancelled
        {
            get { return m_Biscancelled; }
        }

        public PlotLogger PlotLogger
        {
            get { return m_PLplotlogger; }
        }

        public string UniqueEntityId
        {
            get { return m_Suniqueentityid; }
        }
    }

    /// <summary>
    /// Arguments of the BeginPublishingSheet event.
    /// </summary>
    public class BeginPublishingSheetEventArgs : EventArgs
    {
        /// <summary>
        /// Unlike the other argument types, this one holds no native pointer, and all three values
        /// come straight from the constructor.
        /// </summary>
        private DsdEntry m_DEdsdentry;
        private PlotLogger m_PLplotlogger;
        private string m_Suniqueid;

        internal BeginPublishingSheetEventArgs(PlotLogger plotlogger, DsdEntry dsdentry, string uniqueid)
        {
            m_PLplotlogger = plotlogger;
            m_DEdsdentry = dsdentry;
            m_Suniqueid = uniqueid;
        }

        internal BeginPublishingSheetEventArgs()
        {
        }

        public DsdEntry DsdEntry
        {
            get { return m_DEdsdentry; }
        }

        public PlotLogger PlotLogger
        {
            get { return m_PLplotlogger; }
        }

        public string UniqueId
        {
            get { return m_Suniqueid; }
        }
    }

    /// <summary>
    /// Arguments of the BeginSheet and EndSheet events.
    /// </summary>
    public class PublishSheetEventArgs : EventArgs
    {
        private Database m_Ddatabase;
        private DsdData m_DDdsddata;
        /// <summary>
        /// This is the raw address of the native sheet reactor info, cast back by GetImpObj without
        /// any check.
        /// </summary>
        private IntPtr m_IPpDMMSheetReactorInfo;
        private ObjectId m_OIplotlayoutid;
        private PlotLogger m_PLplotlogger;
        private PlotPaperUnit m_PPUplotpaperunit;
        private PlotRotation m_PRplotrotation;
        private PlotType m_PTplottype;

        private unsafe ZcDMMSheetReactorInfo* GetImpObj()
        {
            return (ZcDMMSheetReactorInfo*)m_IPpDMMSheetReactorInfo.ToPointer();
        }

        /// <summary>
        /// The parameters come in a different order from the fields (rotation, paper unit, logger,
        /// plot type, database, layout id), and the native pointer is stored last.
        /// </summary>
        internal PublishSheetEventArgs(IntPtr dmmSheetReactorInfo, PlotRotation plotrotation, PlotPaperUnit plotpaperunit, PlotLogger plotlogger, PlotType plottype, Database database, ObjectId plotlayoutid)
        {
            m_PRplotrotation = plotrotation;
            m_PPUplotpaperunit = plotpaperunit;
            m_PLplotlogger = plotlogger;
            m_PTplottype = plottype;
            m_Ddatabase = database;
            m_OIplotlayoutid = plotlayoutid;
            m_IPpDMMSheetReactorInfo = dmmSheetReactorInfo;
        }

        /// <summary>
        /// This constructor leaves the references null, the enums at their zero values and
        /// PlotLayoutId at its default.
        /// </summary>
        internal PublishSheetEventArgs()
        {
        }

        public Database Database
        {
            get { return m_Ddatabase; }
        }

        public ObjectId PlotLayoutId
        {
            get { return m_OIplotlayoutid; }
        }

        public PlotLogger PlotLogger
        {
            get { return m_PLplotlogger; }
        }

        public PlotPaperUnit PlotPaperUnit
        {
            get { return m_PPUplotpaperunit; }
        }

        public PlotRotation PlotRotation
        {
            get { return m_PRplotrotation; }
        }

        public PlotType PlotType
        {
            get { return m_PTplottype; }
        }
    }

    /// <summary>
    /// Arguments of the InitPublishOptionsDialog event.
    /// </summary>
    public class PublishUIEventArgs : EventArgs
    {
        private DsdData m_DDdsddata;
        private bool m_Bjobwillpublishinbackground;
        private IntPtr m_IPpPublishUIReactorInfo;
        /// <summary>
        /// This pointer to an interface-pointer slot is kept and returned unchanged. A handler that
        /// writes through the IUnknown property therefore writes into memory supplied by the
        /// constructor's caller.
        /// </summary>
        private unsafe IUnknown** m_IUKpUnk;

        private unsafe ZcPublishUIReactorInfo* GetImpObj()
        {
            return (ZcPublishUIReactorInfo*)m_IPpPublishUIReactorInfo.ToPointer();
        }

        /// <summary>
        /// The sheet list, background flag and both pointers are stored as given, and none of them
        /// is checked for null.
        /// </summary>
        internal unsafe PublishUIEventArgs(IUnknown** pUnk, DsdData dsddata, IntPtr publishUIReactorInfo, bool jobwillpublishinbackground)
        {
            m_DDdsddata = dsddata;
            m_Bjobwillpublishinbackground = jobwillpublishinbackground;
            m_IUKpUnk = pUnk;
            m_IPpPublishUIReactorInfo = publishUIReactorInfo;
        }

        internal PublishUIEventArgs()
        {
        }

        public DsdData DsdData
        {
            get { return m_DDdsddata; }
        }

        public unsafe IUnknown** IUnknown
        {
            get { return m_IUKpUnk; }
        }

        /// <summary>
        /// This is the flag given at construction, and it is false when the parameterless
        /// constructor was used.
        /// </summary>
        public bool JobWillPublishInBackground
        {
            get { return m_Bjobwillpublishinbackground; }
        }
    }

    /// <summary>
    /// Class for firing events that controlling Publishing Progress.
    /// </summary>
    public sealed class Publisher : MarshalByRefObject
    {
        /// <summary>
        /// Each native reactor stays null until its first event gets a subscriber, and becomes null
        /// again after teardown. While it exists, it holds a bit set of the events still wanted.
        /// </summary>
        private unsafe MgDwfMetadataManagerReactor* mDMMReactor;
        private unsafe MgPublishReactor* mPLReactor;
        private unsafe MgPublishUIReactor* mZwpublishUIReactor;

        /// <summary>
        /// There is one multicast delegate per event, and null means no subscribers. The add and
        /// remove accessors use the change between null and non-null to set or clear the matching
        /// reactor bit.
        /// </summary>
        private AboutToBeginBackgroundPublishingEventHandler mZwpAboutToBeginBackgroundPublishingEvent;
        private AboutToBeginPublishingEventHandler mZwpAboutToBeginPublishingEvent;
        private AboutToEndPublishingEventHandler mZwpAboutToEndPublishingEvent;
        private AboutToMoveFileEventHandler mZwpAboutToMoveFileEvent;
        private BeginAggregationEventHandler mZwpBeginAggregationEvent;
        private BeginEntityEventHandler mZwpBeginEntityEvent;
        private BeginPublishingSheetEventHandler mZwpBeginPublishingSheetEvent;
        private BeginSheetEventHandler mZwpBeginSheetEvent;
        private CancelledOrFailedPublishingEventHandler mZwpCancelledOrFailedPublishingEvent;
        private EndEntityEventHandler mZwpEndEntityEvent;
        private EndPublishEventHandler mZwpEndPublishEvent;
        private EndSheetEventHandler mZwpEndSheetEvent;
        private InitPublishOptionsDialogEventHandler mZwpInitPublishOptionsDialogEvent;

        /// <summary>
        /// Both assigned reactor pointers start null, and the UI reactor pointer is null by
        /// default, so no native memory is used until a subscription arrives.
        /// </summary>
        internal unsafe Publisher()
		{
			mPLReactor = null;
            mDMMReactor = null;
		}

        private unsafe void addDwfMetadataManagerReactorFlag(int Zwflag)
        {
            // Only the first flag for this reactor pays for allocation and construction; later
            // calls just set another bit on the existing reactor.
            if (mDMMReactor == null)
            {
                // Reserves 16 bytes of unmanaged memory for the native reactor before it is
                // constructed in place. The size has to match the native layout.
                MgDwfMetadataManagerReactor* pmgdwf = (MgDwfMetadataManagerReactor*)Marshal.AllocHGlobal(16);
                try
                {
                    // The in-place constructor receives this Publisher, which ties the native
                    // reactor to this instance. If the constructor throws, the block is freed and
                    // the exception rethrown, and mDMMReactor stays null because the assignment
                    // never happened.
                    mDMMReactor = pmgdwf == null ? null : pmgdwf->ctor_MgDwfMetadataManagerReactor(this);
                }
                catch
                {
                    Marshal.FreeHGlobal((IntPtr)pmgdwf);
                    throw;
                }
            }
            // Bits are set one at a time on the same reactor: subscribing to BeginSheet and then
            // EndEntity sets bits 1 and 4.
            mDMMReactor->SetFlag(Zwflag);
        }
        private unsafe void addPublishReactorFlag(int Zwflag)
        {
            if (mPLReactor == null)
            {
                MgPublishReactor* pmgpr = (MgPublishReactor*)Marshal.AllocHGlobal(16);
                try
                {
                    // This follows the same pattern as the metadata reactor: the constructor gets
                    // this Publisher, and a throw frees the block and leaves mPLReactor null.
                    mPLReactor = pmgpr == null ? null : pmgpr->ctor_MgPublishReactor(this);
                }
                catch
                {
                    Marshal.FreeHGlobal((IntPtr)pmgpr);
                    throw;
                }
            }
            // Several events share this reactor: subscribing to AboutToBeginPublishing and
            // EndPublish sets bits 2 and 64 on one instance.
            mPLReactor->SetFlag(Zwflag);
        }
        private unsafe void ZwaddPublishUIEvent(int Zwflag)
        {
            if (mZwpublishUIReactor == null)
            {
                MgPublishUIReactor* pmgput = (MgPublishUIReactor*)Marshal.AllocHGlobal(16);
                try
                {
                    // This follows the same lazy pattern, and in this class the UI reactor only
                    // ever receives bit 1, from InitPublishOptionsDialog.
                    mZwpublishUIReactor = pmgput == null ? null : pmgput->ctor_MgPublishUIReactor(this);
                }
                catch
                {
                    Marshal.FreeHGlobal((IntPtr)pmgput);
                    throw;
                }
            }
            mZwpublishUIReactor->SetFlag(Zwflag);
        }
        /// <summary>
        /// Clears an event's bit on the publish reactor. With no bit left the reactor leaves the
        /// host and is freed, so the next subscription makes a new one.
        /// </summary>
        private unsafe void ZwremovePublishEvent(int Zwflag)
        {
            // This does nothing when the reactor was never built. With bits 2 and 64 set, clearing
            // 2 leaves the reactor in place, and clearing 64 afterwards is the case that can lead
            // to teardown. Resetting the field to null makes the next add build a fresh reactor.
            if (mPLReactor != null && Module1.PublishReactorRemoveFlag(mPLReactor, Zwflag))
            {
                Module1.DestroyPublishReactor(mPLReactor);
                mPLReactor = null;
            }
        }
        private unsafe void ZwremoveDwfMetadataManagerReactorEvent(int Zwflag)
        {
            // This works like the publish-reactor removal: a true result destroys the metadata
            // reactor, and the null field lets a later BeginSheet, BeginEntity, EndEntity or
            // EndSheet subscription rebuild it.
            if (mDMMReactor != null && Module1.DmmReactorRemoveFlag(mDMMReactor, Zwflag))
            {
                Module1.DestroyDwfMetadataManagerReactor(mDMMReactor);
                mDMMReactor = null;
            }
        }
        private unsafe void ZwremovePublishUIEvent(int Zwflag)
        {
            // The UI reactor carries only bit 1, so clearing it is the case that reports true and
            // destroys the reactor.
            if (mZwpublishUIReactor != null && Module1.PublishUIReactorRemoveFlag(mZwpublishUIReactor, Zwflag))
            {
                Module1.DestroyPublishUIReactor(mZwpublishUIReactor);
                mZwpublishUIReactor = null;
            }
        }
        /// <summary>
        /// Fires an AboutToBeginBackgroundPublishing event.
        /// </summary>
        public void FireAboutToBeginBackgroundPublishing(AboutToBeginBackgroundPublishingEventArgs e)
        {
            // This calls each subscribed handler in subscription order, on the calling thread,
            // with this Publisher as sender. With no subscriber it returns without effect. A
            // handler that throws stops the handlers after it, and the exception reaches the
            // caller.
            if (mZwpAboutToBeginBackgroundPublishingEvent != null)
                mZwpAboutToBeginBackgroundPublishingEvent(this, e);
        }
        /// <summary>
        /// Fires an FireAboutToBeginPublishing event.
        /// </summary>
        public void FireAboutToBeginPublishing(AboutToBeginPublishingEventArgs e)
        {
            if (mZwpAboutToBeginPublishingEvent != null)
                mZwpAboutToBeginPublishingEvent(this, e);
        }
        /// <summary>
        /// Fires an AboutToEndPublishing event.
        /// </summary>
        public void FireAboutToEndPublishing(PublishEventArgs e)
        {
            if (mZwpAboutToEndPublishingEvent != null)
                mZwpAboutToEndPublishingEvent(this, e);
        }
        /// <summary>
        /// Fires an FireAboutToMoveFile event.
        /// </summary>
        public void FireAboutToMoveFile(PublishEventArgs e)
        {
            if (mZwpAboutToMoveFileEvent != null)
                mZwpAboutToMoveFileEvent(this, e);
        }
        /// <summary>
        /// Fires FireBeginAggregation event.
        /// </summary>
        public void FireBeginAggregation(BeginAggregationEventArgs e)
        {
            // The argument object is passed through as given, even when it is null, so handlers
            // must cope with whatever the caller built.
            if (mZwpBeginAggregationEvent != null)
                mZwpBeginAggregationEvent(this, e);
        }

        /// <summary>
        /// Fires FireBeginEntity event.
        /// </summary>
        public void FireBeginEntity(PublishEntityEventArgs e)
        {
            // The bit for this event lives on the metadata reactor, not on the publish reactor.
            if (mZwpBeginEntityEvent != null)
                mZwpBeginEntityEvent(this, e);
        }

        /// <summary>
        /// Fires FireBeginPublishingSheet event.
        /// </summary>
        public void FireBeginPublishingSheet(BeginPublishingSheetEventArgs e)
        {
            if (mZwpBeginPublishingSheetEvent != null)
                mZwpBeginPublishingSheetEvent(this, e);
        }
        /// <summary>
        /// Fires FireBeginSheet event.
        /// </summary>
        public void FireBeginSheet(PublishSheetEventArgs e)
        {
            if (mZwpBeginSheetEvent != null)
                mZwpBeginSheetEvent(this, e);
        }
        /// <summary>
        /// Fires FireCancelledOrFailedPublishing event.
        /// </summary>
        public void FireCancelledOrFailedPublishing(PublishEventArgs e)
        {         
            // Handlers receive the same PublishEventArgs instance that the caller passed in.
            if (mZwpCancelledOrFailedPublishingEvent != null)
                mZwpCancelledOrFailedPublishingEvent(this, e);
        }
        /// <summary>
        /// Fires FireEndEntity event.
        /// </summary>
        public void FireEndEntity(PublishEntityEventArgs e)
        {
            if (mZwpEndEntityEvent != null)
                mZwpEndEntityEvent(this, e);
        }
        /// <summary>
        /// Fires FireEndPublish event.
        /// </summary>
        public void FireEndPublish(PublishEventArgs e)
        {
            if (mZwpEndPublishEvent != null)
                mZwpEndPublishEvent(this, e);
        }
        /// <summary>
        /// Fires FireEndSheet event.
        /// </summary>
        public void FireEndSheet(PublishSheetEventArgs e)
        {
            // EndSheet reuses the sheet argument type of BeginSheet, so handlers see the same
            // properties at both ends of a sheet.
            if (mZwpEndSheetEvent != null)
                mZwpEndSheetEvent(this, e);
        }
        /// <summary>
        /// Fires FireInitPublishOptionsDialog event.
        /// </summary>
        public void FireInitPublishOptionsDialog(PublishUIEventArgs e)
        {
            // This is the only Fire method tied to the UI reactor.
            if (mZwpInitPublishOptionsDialogEvent != null)
                mZwpInitPublishOptionsDialogEvent(this, e);
        }
        public string CurrentPublishedSheetSetPath
        {
            get 
            {
                return null;
            }
        }
        public event AboutToBeginBackgroundPublishingEventHandler AboutToBeginBackgroundPublishing
        {
            add
            {
                // Only the first subscriber sets bit 1 (1 << 0) on the publish reactor; later
                // subscribers only join the delegate chain.
                if (mZwpAboutToBeginBackgroundPublishingEvent == null)
                    addPublishReactorFlag(1 << 0);
                mZwpAboutToBeginBackgroundPublishingEvent = (AboutToBeginBackgroundPublishingEventHandler)Delegate.Combine(mZwpAboutToBeginBackgroundPublishingEvent, value);
            }
            remove 
            {
                // Delegate.Remove returns null only when the last handler is gone. Removing a
                // handler from an already empty chain also gives null and reaches the removal
                // path, which does nothing when no reactor exists.
                mZwpAboutToBeginBackgroundPublishingEvent = (AboutToBeginBackgroundPublishingEventHandler)Delegate.Remove(mZwpAboutToBeginBackgroundPublishingEvent, value);
                if (mZwpAboutToBeginBackgroundPublishingEvent == null)
                    ZwremovePublishEvent(1 << 0);
            }
        }
        public event AboutToBeginPublishingEventHandler AboutToBeginPublishing
        {
            add
            {
                // In this class the publish-reactor bits are: 1 background start, 2 start, 4 begin
                // publishing sheet, 8 aggregation, 16 about to end, 32 move file, 64 end publish,
                // and 128 cancelled or failed.
                if (mZwpAboutToBeginPublishingEvent == null)
                    addPublishReactorFlag(1 << 1);
                mZwpAboutToBeginPublishingEvent = (AboutToBeginPublishingEventHandler)Delegate.Combine(mZwpAboutToBeginPublishingEvent, value);
            }
            remove 
            {
                mZwpAboutToBeginPublishingEvent = (AboutToBeginPublishingEventHandler)Delegate.Remove(mZwpAboutToBeginPublishingEvent, value);
                if (mZwpAboutToBeginPublishingEvent == null)
                    ZwremovePublishEvent(1 << 1);
            }
        }
        public event AboutToEndPublishingEventHandler AboutToEndPublishing
        {
            add
            {
                if (mZwpAboutToEndPublishingEvent == null)
                    addPublishReactorFlag(1 << 4);
                mZwpAboutToEndPublishingEvent = (AboutToEndPublishingEventHandler)Delegate.Combine(mZwpAboutToEndPublishingEvent, value);
            }
            remove 
            {
                mZwpAboutToEndPublishingEvent = (AboutToEndPublishingEventHandler)Delegate.Remove(mZwpAboutToEndPublishingEvent, value);
                if (mZwpAboutToEndPublishingEvent == null)
                    ZwremovePublishEvent(1 << 4);
            }
        }
        public event AboutToMoveFileEventHandler AboutToMoveFile
        {
            add
            {
                if (mZwpAboutToMoveFileEvent == null)
                    addPublishReactorFlag(1 << 5);
                mZwpAboutToMoveFileEvent = (AboutToMoveFileEventHandler)Delegate.Combine(mZwpAboutToMoveFileEvent, value);
            }
            remove 
            { 
                mZwpAboutToMoveFileEvent = (AboutToMoveFileEventHandler)Delegate.Remove(mZwpAboutToMoveFileEvent, value);
                if (mZwpAboutToMoveFileEvent == null)
                    ZwremovePublishEvent(1 << 5);
            }
        }
        public event BeginAggregationEventHandler BeginAggregation
        {
            add
            {
                if (mZwpBeginAggregationEvent == null)
                    addPublishReactorFlag(1 << 3);
                mZwpBeginAggregationEvent = (BeginAggregationEventHandler)Delegate.Combine(mZwpBeginAggregationEvent, value);
            }
            remove 
            {
                mZwpBeginAggregationEvent = (BeginAggregationEventHandler)Delegate.Remove(mZwpBeginAggregationEvent, value);
                if (mZwpBeginAggregationEvent == null)
                    ZwremovePublishEvent(1 << 3);
            }
        }

        public event BeginEntityEventHandler BeginEntity
        {
            add
            {
                // In this class the metadata-reactor bits are: 1 BeginSheet, 2 BeginEntity, 4
                // EndEntity and 8 EndSheet; this event takes bit 2.
                if (mZwpBeginEntityEvent == null)
                    addDwfMetadataManagerReactorFlag(1 << 1);
                mZwpBeginEntityEvent = (BeginEntityEventHandler)Delegate.Combine(mZwpBeginEntityEvent, value);
            }
            remove 
            {
                mZwpBeginEntityEvent = (BeginEntityEventHandler)Delegate.Remove(mZwpBeginEntityEvent, value);
                if (mZwpBeginEntityEvent == null)
                    ZwremoveDwfMetadataManagerReactorEvent(1 << 1);
            }
        }

        public event BeginPublishingSheetEventHandler BeginPublishingSheet
        {
            add
            {
                // BeginPublishingSheet is served by the publish reactor (bit 4), unlike
                // BeginSheet, which goes to the metadata reactor.
                if (mZwpBeginPublishingSheetEvent == null)
                    addPublishReactorFlag(1 << 2);
                mZwpBeginPublishingSheetEvent = (BeginPublishingSheetEventHandler)Delegate.Combine(mZwpBeginPublishingSheetEvent, value);
            }
            remove 
            {
                mZwpBeginPublishingSheetEvent = (BeginPublishingSheetEventHandler)Delegate.Remove(mZwpBeginPublishingSheetEvent, value);
                if (mZwpBeginPublishingSheetEvent == null)
                    ZwremovePublishEvent(1 << 2);
            }
        }
        public event BeginSheetEventHandler BeginSheet
        {
            add
            {
                if (mZwpBeginSheetEvent == null)
                    addDwfMetadataManagerReactorFlag(1 << 0);
                mZwpBeginSheetEvent = (BeginSheetEventHandler)Delegate.Combine(mZwpBeginSheetEvent, value);
            }
            remove 
            {
                mZwpBeginSheetEvent = (BeginSheetEventHandler)Delegate.Remove(mZwpBeginSheetEvent, value);
                if (mZwpBeginSheetEvent == null)
                    ZwremoveDwfMetadataManagerReactorEvent(1 << 0);
            }
        }
        public event CancelledOrFailedPublishingEventHandler CancelledOrFailedPublishing
        {
            add 
            {
                // Bit 128 is the highest bit used on the publish reactor here.
                if (mZwpCancelledOrFailedPublishingEvent == null)
                    addPublishReactorFlag(1 << 7);
                mZwpCancelledOrFailedPublishingEvent = (CancelledOrFailedPublishingEventHandler)Delegate.Combine(mZwpCancelledOrFailedPublishingEvent, value);
            }     
            remove 
            {
                mZwpCancelledOrFailedPublishingEvent = (CancelledOrFailedPublishingEventHandler)Delegate.Remove(mZwpCancelledOrFailedPublishingEvent, value);
                if (mZwpCancelledOrFailedPublishingEvent == null)
                    ZwremovePublishEvent(1 << 7);
            }
        }
        public event EndEntityEventHandler EndEntity
        {
            add
            {
                if (mZwpEndEntityEvent == null)
                    addDwfMetadataManagerReactorFlag(1 << 2);
                mZwpEndEntityEvent = (EndEntityEventHandler)Delegate.Combine(mZwpEndEntityEvent, value);
            }
            remove 
            {
                mZwpEndEntityEvent = (EndEntityEventHandler)Delegate.Remove(mZwpEndEntityEvent, value);
                if (mZwpEndEntityEvent == null)
                    ZwremoveDwfMetadataManagerReactorEvent(1 << 2);
            }
        }

        public event EndPublishEventHandler EndPublish
        {
            add
            {
                if (mZwpEndPublishEvent == null)
                    addPublishReactorFlag(1 << 6);
                mZwpEndPublishEvent = (EndPublishEventHandler)Delegate.Combine(mZwpEndPublishEvent, value);
            }
            remove 
            {
                mZwpEndPublishEvent = (EndPublishEventHandler)Delegate.Remove(mZwpEndPublishEvent, value);
                if (mZwpEndPublishEvent == null)
                    ZwremovePublishEvent(1 << 6);
            }
        }

        public event EndSheetEventHandler EndSheet
        {
            add
            {
                if (mZwpEndSheetEvent == null)
                    addDwfMetadataManagerReactorFlag(1 << 3);
                mZwpEndSheetEvent = (EndSheetEventHandler)Delegate.Combine(mZwpEndSheetEvent, value);
            }
            remove 
            {
                mZwpEndSheetEvent = (EndSheetEventHandler)Delegate.Remove(mZwpEndSheetEvent, value);
                if (mZwpEndSheetEvent == null)
                    ZwremoveDwfMetadataManagerReactorEvent(1 << 3);
            }
        }

        public event InitPublishOptionsDialogEventHandler InitPublishOptionsDialog
        {
            add
            {
                // This is the only event on the UI reactor, so its first subscriber is what
                // creates that reactor.
                if (mZwpInitPublishOptionsDialogEvent == null)
                    ZwaddPublishUIEvent(1 << 0);
                mZwpInitPublishOptionsDialogEvent = (InitPublishOptionsDialogEventHandler)Delegate.Combine(mZwpInitPublishOptionsDialogEvent, value);
            }
            remove 
            {
                mZwpInitPublishOptionsDialogEvent = (InitPublishOptionsDialogEventHandler) Delegate.Remove(mZwpInitPublishOptionsDialogEvent, value);
                if (mZwpInitPublishOptionsDialogEvent == null)
                    ZwremovePublishUIEvent(1 << 0);
            }
        }
        /// <summary>
        /// Hands the sheet list to the host's publisher, which publishes each sheet and reports
        /// through the reactors. A null plot configuration lets each sheet use its own.
        /// </summary>
        public unsafe void PublishExecute(DsdData dsdData, PlotConfig plotConfig)
        {
            // dsdData must not be null because its native object is read. A null plotConfig
            // becomes a null native pointer.
            Module1.zcplPublishExecute(dsdData.GetImpObj(), plotConfig == null ? null : plotConfig.GetImpObj());
        }
        /// <summary>
        /// Publishes the current drawing's layouts; bOverride is handed on to the host's publisher.
        /// </summary>
        public void PublishSelectedLayouts(bool bOverride)
        {
            Module1.zcplPublishSelectedLayouts(bOverride);
        }
        /// <summary>
        /// Shows the host's publish dialog over the sheet list, with the named page setups (and the
        /// files they come from, where given) and the options button's text and dialog title.
        /// </summary>
        public unsafe void ShowPublishDialog(DsdData dsdData, PlotConfig plotConfig, StringCollection namePageSetups, StringCollection namePageSetupPaths, string optionsDialogTitle, string optionsButtonText)
        {
            // A null page-setup list counts as zero entries. The arrays are then empty, fixed over
            // an empty array yields null pointers, and the host gets null lists with a count of 0.
            int count = namePageSetups == null ? 0 : namePageSetups.Count;
            IntPtr[] names = new IntPtr[count];
            IntPtr[] paths = new IntPtr[count];
            try
            {
                for (int i = 0; i < count; i++)
                {
                    names[i] = Marshal.StringToHGlobalUni(namePageSetups[i]);
                    // Paths are matched to names by index. A missing or shorter path list is
                    // padded with empty strings, and extra paths are ignored: 3 names with 1 path
                    // send that path, then "" and "".
                    paths[i] = Marshal.StringToHGlobalUni(namePageSetupPaths != null && i < namePageSetupPaths.Count ? namePageSetupPaths[i] : "");
                }
                // The arrays are pinned so their addresses stay valid during the call, and an
                // IntPtr has the same size as a char*, which allows the cast to char**. Null title
                // or button text is replaced by "", so the host always gets a non-null string.
                fixed (IntPtr* pNames = names, pPaths = paths)
                fixed (char* pTitle = optionsDialogTitle ?? "", pButton = optionsButtonText ?? "")
                    Module1.zcplShowPublishDialog(dsdData.GetImpObj(), plotConfig == null ? null : plotConfig.GetImpObj(), (char**)pNames, (char**)pPaths, count, pTitle, pButton);
            }
            finally
            {
                // This runs even if the dialog call throws, so each string allocated above is
                // released.
                for (int i = 0; i < count; i++)
                {
                    Marshal.FreeHGlobal(names[i]);
                    Marshal.FreeHGlobal(paths[i]);
                }
            }
        }

        /// <summary>
        /// Shows the host's DWF options dialog over a copy of the sheet list. On OK the result holds
        /// the edited copy and the plot configuration; on Cancel only the status.
        /// </summary>
        public unsafe OptionsDialogResult ShowDwfOptionsDialog(DsdData dsdData, PlotConfig plotConfig, string optionsDialogTitle)
        {
            // ret starts at its default value, so any result other than OK carries a null sheet
            // list and a null plot configuration.
            OptionsDialogResult ret = default(OptionsDialogResult);
            // The host writes the edited sheet list into this fresh DsdData, not into dsdData.
            DsdData edited = new DsdData();
            fixed (char* pTitle = optionsDialogTitle ?? "")
                ret.m_DRdlgRes = (DialogResult)Module1.zcplShowDwfOptionsDialog(dsdData.GetImpObj(), plotConfig == null ? null : plotConfig.GetImpObj(), pTitle, edited.GetImpObj());
            // The host's integer result is cast straight to DialogResult, and only OK keeps the
            // edited copy.
            if (ret.m_DRdlgRes == DialogResult.OK)
            {
                ret.m_DDdsdData = edited;
                // This is the caller's own PlotConfig instance, not a copy.
                ret.m_PCplotConfig = plotConfig;
            }
            else
                edited.Dispose();
            return ret;
        }
        /// <summary>
        /// Publishes a sheet-list file through the host's publisher; 0 when it was published.
        /// </summary>
        public unsafe int PublishDsd(string dsdFile, PlotProgressDialog plotProgressDialog)
        {
            // A null dsdFile is pinned as a null pointer and passed on as such. A null progress
            // dialog is likewise passed as a null native pointer.
            fixed (char* pFile = dsdFile)
                return Module1.zcplPublishDsd(pFile, plotProgressDialog == null ? null : plotProgressDialog.GetImpObj());
        }
    }
}
