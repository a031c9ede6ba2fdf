namespace EvnoTec.ZaldeLix.Windows { public sealed partial class PaneCollection { public int Count=>0; public void Clear(){} public bool Contains(object o)=>false; public void RemoveAt(int i){}}
public sealed partial class TrayItemCollection { public int Count=>0; public void Clear(){} public bool Contains(object o)=>false; public void RemoveAt(int i){} }
internal sealed partial class StatusBarEnumeratorImpl { public object Current=>null; } }
