namespace EvnoTec.ZaldeLix.Windows { public sealed partial class PaneCollection { public int Count=>0; public void Clear(){} public bool Contains(object o)=>false; public void RemoveAt(int i){}}
public sealed partial class TrayItemCollection { public int Count=>0; public void Clear(){} public bool Contains(object o)=>false; public void RemoveAt(int i){} }
internal sealed partial class StatusBarEnumeratorImpl { public object Current=>null; } }
namespace EvnoTec.ZaldeLix.EditorInput { public abstract partial class SelectionSet { internal virtual ZdsName GetZdsName()=>default; } public sealed partial class SelectionSetDelayMarshalled { public override EvnoTec.ZaldeLix.DatabaseServices.ObjectId[] GetObjectIds()=>null; public override SelectedObject this[int i]=>null; } }
