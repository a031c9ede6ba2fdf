/*
 * Declares the shared vocabulary for plotting, publishing, command-line runtime and palette/window
 * code: enums for statuses, types and flag sets, event and callback delegate signatures, and one
 * read-only interface for command metadata. Nothing here holds state or runs logic; other code
 * passes these values and implements these delegates.
 */
using System;
using System.Runtime.InteropServices;
namespace EvnoTec.ZaldeLix.PlottingServices
{
	/// <summary>
	/// SheetCancelStatusCount is 4, one past the highest of the other members (0 to 3), so it
	/// equals the count of real statuses rather than being a status itself.
	/// </summary>
	public enum SheetCancelStatus
	{
		SheetCancelStatusCount = 4,
		SheetCanceledByCaller = 3,
		SheetCanceledByCancelAllButton = 2,
		SheetCanceledByCancelButton = 1,
		SheetContinue = 0
	}
	/// <summary>
	/// Values are listed out of order but cover 0 to 6 without gaps; a cast from any other int
	/// still succeeds and yields an unnamed value.
	/// </summary>
	public enum SheetType
	{
		OriginalDevice = 2,
		MultiDwf = 1,
		SingleDwf = 0,
		SingleDwfx = 3,
		MultiDwfx = 4,
		SinglePdf = 5,
		MultiPdf = 6
	}
	public enum StdConfiguration
	{
		PublishToWebPng = 7,
		PublishToWebJpg = 6,
		PublishToWebDwf = 5,
		DwfEplotOptForViewing = 4,
		DwfEplotOptForPlotting = 3,
		Dwf6ePlot = 2,
		DefaultWindowsSysPrinter = 1,
		NoneDevice = 0,
	}
}
namespace EvnoTec.ZaldeLix.Publishing
{
	public delegate void AboutToBeginBackgroundPublishingEventHandler(object sender, AboutToBeginBackgroundPublishingEventArgs e);
	public delegate void AboutToBeginPublishingEventHandler(object sender, AboutToBeginPublishingEventArgs e);
	public delegate void AboutToEndPublishingEventHandler(object sender, PublishEventArgs e);
	public delegate void AboutToMoveFileEventHandler(object sender, PublishEventArgs e);
	public delegate void BeginAggregationEventHandler(object sender, BeginAggregationEventArgs e);
	public delegate void BeginEntityEventHandler(object sender, PublishEntityEventArgs e);
	public delegate void BeginPublishingSheetEventHandler(object sender, BeginPublishingSheetEventArgs e);
	public delegate void BeginSheetEventHandler(object sender, PublishSheetEventArgs e);
	public delegate void CancelledOrFailedPublishingEventHandler(object sender, PublishEventArgs e);
	public delegate void EndEntityEventHandler(object sender, PublishEntityEventArgs e);
	public delegate void EndPublishEventHandler(object sender, PublishEventArgs e);
	public delegate void EndSheetEventHandler(object sender, PublishSheetEventArgs e);
	public delegate void InitPublishOptionsDialogEventHandler(object sender, PublishUIEventArgs e);
}
namespace EvnoTec.ZaldeLix.Runtime
{
	/// <summary>
	/// Current is -1 and sits outside the 0 to 4 range of concrete formats.
	/// </summary>
	public enum AngularUnitFormat
	{
		Surveyor = 4,
		Radians = 3,
		Grads = 2,
		DegreesMinutesSeconds = 1,
		Degrees = 0,
		Current = -1
	}
	/// <summary>
	/// Single-bit flags that can be combined, e.g. Transparent | UsePickSet is 3. Modal is 0, so it
	/// adds nothing to a combination and HasFlag(Modal) is true for every value.
	/// </summary>
	[Flags]
	public enum CommandFlags
	{
		Redraw = 4,
		Transparent = 1,
		NoHistory = 0x800000,
		Interruptible = 0x400000,
		Session = 0x200000,
		DocExclusiveLock = 0x100000,
		DocReadLock = 0x080000,
		NoInternalLock = 0x020000,
		NoNewStack = 0x010000,
		Defun = 2048,
		InProgress = 1024,
		Undefined = 512,
		NoOem = 256,
		PlotOnly = 128,
		NoPaperSpace = 64,
		NoTileMode = 32,
		NoMultiple = 16,
		NoPerspective = 8,
		UsePickSet = 2,
		Modal = 0
	}
	/// <summary>
	/// Cdecl fixes the calling convention when this delegate is marshalled to a native function
	/// pointer; the managed delegate must stay referenced while native code can call it, or the
	/// garbage collector may reclaim it.
	/// </summary>
	[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
	public delegate void CommandInvokeHandler();
	/// <summary>
	/// No member is 0, so default(DistanceUnitFormat) matches no name; Current is -1.
	/// </summary>
	public enum DistanceUnitFormat
	{
		Fractional = 5,
		Architectural = 4,
		Engineering = 3,
		Decimal = 2,
		Scientific = 1,
		Current = -1
	}
	/// <summary>
	/// Exposes only getters, so implementers supply fixed metadata describing a command, including
	/// its CommandFlags.
	/// </summary>
	public interface ICommandLineCallable
	{
		Type ContextMenuExtensionType
		{
			get;
		}

		CommandFlags Flags
		{
			get;
		}

		string GlobalName
		{
			get;
		}

		string GroupName
		{
			get;
		}

		string HelpFileName
		{
			get;
		}

		string HelpTopic
		{
			get;
		}

		string LocalizedNameId
		{
			get;
		}
	}
	/// <summary>
	/// Fixed codes between 5000 and 5021 with gaps, e.g. none at 5011 to 5013, so Enum.IsDefined is
	/// the way to tell whether an incoming int names a member.
	/// </summary>
	public enum LispDataType
	{
		Void = 5014,
		Int32 = 5010,
		Int16 = 5003,
		Double = 5001,
		T_atom = 5021,
		Nil = 5019,
		DottedPair = 5018,
		ListEnd = 5017,
		ListBegin = 5016,
		Orientation = 5008,
		SelectionSet = 5007,
		None = 5000,
		Point3d = 5009,
		ObjectId = 5006,
		Text = 5005,
		Angle = 5004,
		Point2d = 5002
	}
	/// <summary>
	/// Same cdecl marshalling rule as CommandInvokeHandler, but the callback returns an int to the
	/// caller.
	/// </summary>
	[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
	public delegate int LispInvokeHandler();
}
namespace EvnoTec.ZaldeLix.Windows
{
	/// <summary>
	/// Not a flag set: 0 to 24 are each used once, and All is the plain value 24, not a combination
	/// of the others.
	/// </summary>
	public enum DefaultPane
	{
		Table = 13,
		LineWeight = 7,
		LayoutMoreIcon = 23,
		LayoutIcon = 22,
		ModelIcon = 21,
		LayoutModelIcons = 20,
		DynamicUcs = 19,
		Paper = 9,
		PaperModel = 8,
		ViewportMaximizeNext = 17,
		ViewportMaximize = 16,
		ViewportMaximizePrevious = 15,
		Spacer = 14,
		DynamicInput = 18,
		ObjectTrack = 6,
		ObjectSnap = 11,
		Polar = 5,
		Ortho = 4,
		Snap = 2,
		CursorCoordinates = 1,
		ModeMacro = 0,
		Float = 12,
		Grid = 3,
		All = 24,
		Model = 10
	}
	/// <summary>
	/// Sides occupy separate bits from 0x1000 to 0x8000, so Left | Right is 0x5000 and None (0)
	/// means no side.
	/// </summary>
	[Flags]
	public enum DockSides
	{
		Bottom = 0x8000,
		Right = 0x4000,
		Top = 0x2000,
		Left = 0x1000,
		None = 0
	}
	public enum IconType
	{
		None = 3,
		Information = 2,
		Critical = 1,
		Warning = 0
	}
	/// <summary>
	/// No member is 0, so an empty combination prints as "0" from ToString.
	/// </summary>
	[Flags]
	public enum OpenFileDialogFlags
	{
		AllowMultiple = 0x1000,
		AllowFoldersOnly = 2048,
		ForceDefaultFolder = 256,
		NoShellExtensions = 1024,
		NoFtpSites = 512,
		DoNotTransferRemoteFiles = 64,
		DefaultIsFolder = 16,
		AllowAnyExtension = 4
	}
	/// <summary>
	/// PaletteSetDestroyEventHandler and PaletteSetTitleBarLocationChangeEventHandler carry plain
	/// EventArgs; the others have their own argument types.
	/// </summary>
	public delegate void PaletteActivatedEventHandler(object sender, PaletteActivatedEventArgs e);
	public delegate void PaletteAddContextMenuEventHandler(object sender, PaletteAddContextMenuEventArgs e);
	public delegate void PalettePersistEventHandler(object sender, PalettePersistEventArgs e);
	public delegate void PaletteSetDestroyEventHandler(object sender, EventArgs e);
	public delegate void PaletteSetHelpEventHandler(object sender, PaletteSetHelpEventArgs e);
	public delegate void PaletteSetMoveEventHandler(object sender, PaletteSetMoveEventArgs e);
	public delegate void PaletteSetShowDockBarEventHandler(object sender, PaletteShowDockBarEventArgs e);
	public delegate void PaletteSetSizeEventHandler(object sender, PaletteSetSizeEventArgs e);
	public delegate void PaletteSetStateEventHandler(object sender, PaletteSetStateEventArgs e);
	/// <summary>
	/// Each style is one bit, e.g. ShowCloseButton | ShowAutoHideButton is 10.
	/// </summary>
	[Flags]
	public enum PaletteSetStyles
	{
		ShowCloseButton = 8,
		UsePaletteNameAsTitleForSingle = 128,
		ShowTabForSingle = 64,
		Snappable = 32,
		NameEditable = 16,
		ShowPropertiesMenu = 4,
		ShowAutoHideButton = 2
	}
	public enum PaletteSetTitleBarLocation
	{
		Right = 1,
		Left = 0
	}
	public delegate void PaletteSetTitleBarLocationChangeEventHandler(object sender, EventArgs e);
	[Flags]
	public enum PaneStyles
	{
		Command = 16,
		Normal = 8,
		Stretch = 4,
		PopUp = 32,
		PopOut = 2,
		NoBorders = 1
	}
	/// <summary>
	/// Same-named members carry the same values as in OpenFileDialogFlags, but the types are
	/// distinct, so moving a value between them needs a cast.
	/// </summary>
	[Flags]
	public enum SaveFileDialogFlags
	{
		NoShellExtensions = 1024,
		NoFtpSites = 512,
		ForceDefaultFolder = 256,
		NoUrls = 128,
		DoNotTransferRemoteFiles = 64,
		DoNotWarnIfFileExist = 32,
		DefaultIsFolder = 16,
		AllowAnyExtension = 4
	}
	/// <summary>
	/// Values run 0 to 4 instead of being single bits: Floating (3) contains the bits of Show (1)
	/// and Docking (2), so HasFlag(Show) is true for Floating.
	/// </summary>
	[Flags]
	public enum StateEventIndex
	{
		Show = 1,
		ThemeChange = 4,
		Floating = 3,
		Docking = 2,
		Hide = 0
	}
	public delegate void StatusBarMouseDownEventHandler(object sender, StatusBarMouseDownEventArgs e);
}
