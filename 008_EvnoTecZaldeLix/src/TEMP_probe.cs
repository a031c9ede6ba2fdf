namespace EvnoTec.ZaldeLix.GraphicsSystem { public class View {} }
namespace EvnoTec.ZaldeLix.PlottingServices { public class PlotInfo {} }
namespace EvnoTec.ZaldeLix.EditorInput { public abstract partial class SelectionSet { internal virtual ZdsName GetZdsName()=>default; } public sealed partial class SelectionSetDelayMarshalled { public override EvnoTec.ZaldeLix.DatabaseServices.ObjectId[] GetObjectIds()=>null; public override SelectedObject this[int i]=>null; } }
