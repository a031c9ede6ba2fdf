namespace EvnoTec.ZaldeLix.GraphicsSystem { public class View {} }
namespace EvnoTec.ZaldeLix.PlottingServices { public class PlotInfo {} }
internal sealed partial class ConfigurationSectionOnRegistry { public EvnoTec.ZaldeLix.ApplicationServices.IConfigurationSection CreateSubsection(string name)=>null; public bool Contains(string n)=>false; public void Delete(string n){} public bool ContainsSubsection(string n)=>false; public void DeleteSubsection(string n){} public EvnoTec.ZaldeLix.ApplicationServices.IConfigurationSection OpenSubsection(string n)=>null; public object ReadProperty(string n, object d)=>null; public void WriteProperty(string n, object v){} }
namespace EvnoTec.ZaldeLix.Windows { public sealed partial class PaneCollection { public int Count=>0; public void Clear(){} public bool Contains(object o)=>false; public void RemoveAt(int i){}}
public sealed partial class TrayItemCollection { public int Count=>0; public void Clear(){} public bool Contains(object o)=>false; public void RemoveAt(int i){} }
internal sealed partial class StatusBarEnumeratorImpl { public object Current=>null; } }
