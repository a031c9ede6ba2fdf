using System;
using System.IO;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.GraphicsInterface;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.Publishing;
using EvnoTec.ZaldeLix.PlottingServices;
using Exception = EvnoTec.ZaldeLix.Runtime.Exception;

namespace EvnoTec.ZaldeLix.PlottingServices
{
  // Exposes the unmanaged APIs of PlotProgressDialog.

  [Wrapper("AcPlPlotProgressDialog")]
  public class PlotProgressDialog : PlotProgress
  {
    internal new unsafe ZcPlPlotProgressDialog* GetImpObj()
    {
      // The base pointer is reinterpreted as the dialog type, which holds because this wrapper is
      // only constructed around such an object.
      return (ZcPlPlotProgressDialog*)base.GetImpObj();
    }

    internal PlotProgressDialog(IntPtr unmanagedPointer, bool autoDelete) : base(unmanagedPointer, autoDelete) { }

    // Disposes of this PlotProgressDialog instance.

    public void Destroy()
    {
      if (this != null)
        ((IDisposable)this).Dispose();
    }
  }
}

namespace EvnoTec.ZaldeLix.PlottingServices
{
  // Manages the PlotReactor.

  public sealed partial class PlotReactorManager
  {
    public PlotReactorManager() : base()
    {
    }

    /// <summary>
    /// The handler lists are static, so every PlotReactorManager instance shares one set of
    /// subscribers. Subscribing through one instance is seen by raises on any other instance.
    /// </summary>
    private static BeginPlotEventHandler m_beginPlot = null;
    public event BeginPlotEventHandler BeginPlot
    {
      add
      {
        // The shared handler count goes up before the delegate is combined. Each add is matched by
        // one DecrementHandlerCount in remove, so adding the same handler twice counts twice and
        // needs two removes.
        PlotReactorManager.IncrementHandlerCount();
        PlotReactorManager.m_beginPlot = (BeginPlotEventHandler)Delegate.Combine(
          PlotReactorManager.m_beginPlot, value);
      }

      remove
      {
        PlotReactorManager.m_beginPlot = (BeginPlotEventHandler)Delegate.Remove(
          PlotReactorManager.m_beginPlot, value);
        // The count goes down even when the handler was never subscribed, because Delegate.Remove
        // does not report whether it found a match.
        PlotReactorManager.DecrementHandlerCount();
      }
    }

    public void raise_BeginPlot(object sender, BeginPlotEventArgs arguments)
    {
      if (m_beginPlot != null)
      {
        m_beginPlot(this, arguments);
      }
    }

    private static BeginDocumentEventHandler m_beginDocument = null;
    public event BeginDocumentEventHandler BeginDocument
    {
      add
      {
        PlotReactorManager.IncrementHandlerCount();
        PlotReactorManager.m_beginDocument = (BeginDocumentEventHandler)Delegate.Combine(
          PlotReactorManager.m_beginDocument, value);
      }

      remove
      {
        PlotReactorManager.m_beginDocument = (BeginDocumentEventHandler)Delegate.Remove(
          PlotReactorManager.m_beginDocument, value);
        PlotReactorManager.DecrementHandlerCount();
      }
    }

    public void raise_BeginDocument(object sender, BeginDocumentEventArgs arguments)
    {
      if (m_beginDocument != null)
      {
        m_beginDocument(this, arguments);
      }
    }

    private static BeginPageEventHandler m_beginPage = null;
    public event BeginPageEventHandler BeginPage
    {
      add
      {
        PlotReactorManager.IncrementHandlerCount();
        PlotReactorManager.m_beginPage = (BeginPageEventHandler)Delegate.Combine(
          PlotReactorManager.m_beginPage, value);
      }

      remove
      {
        PlotReactorManager.m_beginPage = (BeginPageEventHandler)Delegate.Remove(
          PlotReactorManager.m_beginPage, value);
        PlotReactorManager.DecrementHandlerCount();
      }
    }

    public void raise_BeginPage(object sender, BeginPageEventArgs arguments)
    {
      if (m_beginPage != null)
      {
        m_beginPage(this, arguments);
      }
    }

    private static EndPlotEventHandler m_endPlot = null;
    public event EndPlotEventHandler EndPlot
    {
      add
      {
        PlotReactorManager.IncrementHandlerCount();
        PlotReactorManager.m_endPlot = (EndPlotEventHandler)Delegate.Combine(
          PlotReactorManager.m_endPlot, value);
      }

      remove
      {
        PlotReactorManager.m_endPlot = (EndPlotEventHandler)Delegate.Remove(
          PlotReactorManager.m_endPlot, value);
        PlotReactorManager.DecrementHandlerCount();
      }
    }

    public void raise_EndPlot(object sender, EndPlotEventArgs arguments)
    {
      if (m_endPlot != null)
      {
        m_endPlot(this, arguments);
      }
    }

    private static EndDocumentEventHandler m_endDocument = null;
    public event EndDocumentEventHandler EndDocument
    {
      add
      {
        PlotReactorManager.IncrementHandlerCount();
        PlotReactorManager.m_endDocument = (EndDocumentEventHandler)Delegate.Combine(
          PlotReactorManager.m_endDocument, value);
      }

      remove
      {
        PlotReactorManager.m_endDocument = (EndDocumentEventHandler)Delegate.Remove(
          PlotReactorManager.m_endDocument, value);
        PlotReactorManager.DecrementHandlerCount();
      }
    }

    public void raise_EndDocument(object sender, EndDocumentEventArgs arguments)
    {
      if (m_endDocument != null)
      {
        m_endDocument(this, arguments);
      }
    }

    private static EndPageEventHandler m_endPage = null;
    public event EndPageEventHandler EndPage
    {
      add
      {
        PlotReactorManager.IncrementHandlerCount();
        PlotReactorManager.m_endPage = (EndPageEventHandler)Delegate.Combine(
          PlotReactorManager.m_endPage, value);
      }

      remove
      {
        PlotReactorManager.m_endPage = (EndPageEventHandler)Delegate.Remove(
          PlotReactorManager.m_endPage, value);
        PlotReactorManager.DecrementHandlerCount();
      }
    }

    public void raise_EndPage(object sender, EndPageEventArgs arguments)
    {
      if (m_endPage != null)
      {
        m_endPage(this, arguments);
      }
    }

    private static PlotCancelledEventHandler m_plotCancelled = null;
    public event PlotCancelledEventHandler PlotCancelled
    {
      add
      {
        PlotReactorManager.IncrementHandlerCount();
        PlotReactorManager.m_plotCancelled = (PlotCancelledEventHandler)Delegate.Combine(
          PlotReactorManager.m_plotCancelled, value);
      }

      remove
      {
        PlotReactorManager.m_plotCancelled = (PlotCancelledEventHandler)Delegate.Remove(
          PlotReactorManager.m_plotCancelled, value);
        PlotReactorManager.DecrementHandlerCount();
      }
    }

    public void raise_PlotCancelled(object sender, EventArgs arguments)
    {
      if (m_plotCancelled != null)
      {
        m_plotCancelled(this, arguments);
      }
    }

    private static PageCancelledEventHandler m_pageCancelled = null;
    public event PageCancelledEventHandler PageCancelled
    {
      add
      {
        PlotReactorManager.IncrementHandlerCount();
        PlotReactorManager.m_pageCancelled = (PageCancelledEventHandler)Delegate.Combine(
          PlotReactorManager.m_pageCancelled, value);
      }

      remove
      {
        PlotReactorManager.m_pageCancelled = (PageCancelledEventHandler)Delegate.Remove(
          PlotReactorManager.m_pageCancelled, value);
        PlotReactorManager.DecrementHandlerCount();
      }
    }

    public void raise_PageCancelled(object sender, EventArgs arguments)
    {
      if (m_pageCancelled != null)
      {
        m_pageCancelled(this, arguments);
      }
    }

    /// <summary>
    /// Shared by all events and all instances. Every add raises it by one and every remove lowers
    /// it by one.
    /// </summary>
    private static int m_nHandlers = 0;
  }
}

namespace EvnoTec.ZaldeLix.PlottingServices
{
  public class BeginPlotEventArgs: EventArgs
  {
    private PlotProgress m_PPProgress;
    private PlotType m_PTplotType;

    private BeginPlotEventArgs()
    {
    }

    public BeginPlotEventArgs(PlotProgress progress, PlotType plotType)
    {
      m_PPProgress = progress;
      m_PTplotType = plotType;
    }

    public PlotProgress PlotProgress
    {
      get
      {
        return m_PPProgress;
      }
    }

    public PlotType PlotType
    {
      get
      {
        return m_PTplotType;
      }
    }
  }

  public class BeginDocumentEventArgs: EventArgs
  {
    private PlotInfo m_PIPlotInfo;
    private string m_SDocName;
    private int m_ICopies;
    private bool m_BPlotToFile;
    private string m_SFileName;

    private BeginDocumentEventArgs()
    {
    }

    public BeginDocumentEventArgs(PlotInfo plotInfo, string documentName,
      int copies, bool plotToFile, string fileName)
    {
      m_PIPlotInfo = plotInfo;
      m_SDocName = documentName;
      m_ICopies = copies;
      m_BPlotToFile = plotToFile;
      m_SFileName = fileName;
    }

    public PlotInfo PlotInfo
    {
      get
      {
        return m_PIPlotInfo;
      }
    }

    public string DocumentName
    {
      get
      {
        return m_SDocName;
      }
    }

    public int Copies
    {
      get
      {
        return m_ICopies;
      }
    }

    public bool PlotToFile
    {
      get
      {
        return m_BPlotToFile;
      }
    }

    public string FileName
    {
      get
      {
        return m_SFileName;
      }
    }
  }

  public class BeginPageEventArgs: EventArgs
  {
    private PlotInfo m_PIPlotInfo;
    private PlotPageInfo m_PPIPlotPageInfo;
    private bool m_BLastPage;

    private BeginPageEventArgs()
    {
    }

    public BeginPageEventArgs(PlotPageInfo plotPageInfo, PlotInfo plotInfo,
      bool lastPage)
    {
      m_PIPlotInfo = plotInfo;
      m_PPIPlotPageInfo = plotPageInfo;
      m_BLastPage = lastPage;
    }

    public PlotInfo PlotInfo
    {
      get
      {
        return this.m_PIPlotInfo;
      }
    }

    public PlotPageInfo PlotPageInfo
    {
      get
      {
        return this.m_PPIPlotPageInfo;
      }
    }

    public bool LastPage
    {
      get
      {
        return this.m_BLastPage;
      }
    }
  }

  public class EndPageEventArgs: EventArgs
  {
    private SheetCancelStatus m_SCSstatus;

    private EndPageEventArgs()
    {
    }

    public EndPageEventArgs(SheetCancelStatus status)
    {
      m_SCSstatus = status;
    }

    public SheetCancelStatus Status
    {
      get
      {
        return m_SCSstatus;
      }
    }
  }

  public class EndDocumentEventArgs: EventArgs
  {
    private PlotCancelStatus m_PCSstatus;

    private EndDocumentEventArgs()
    {
    }

    public EndDocumentEventArgs(PlotCancelStatus status)
    {
      m_PCSstatus = status;
    }

    public PlotCancelStatus Status
    {
      get
      {
        return m_PCSstatus;
      }
    }
  }

  public class EndPlotEventArgs: EventArgs
  {
    private PlotCancelStatus m_PCSstatus;

    private EndPlotEventArgs()
    {
    }

    public EndPlotEventArgs(PlotCancelStatus status)
    {
      m_PCSstatus = status;
    }

    public PlotCancelStatus Status
    {
      get
      {
        return m_PCSstatus;
      }
    }
  }
}

namespace EvnoTec.ZaldeLix.Publishing
{
  public sealed class EPlotProperty
  {
    // Defines the private member variables of EPlotProperty.

    private string m_Scategory;
    private string m_Sname;
    private string m_Stype;
    private string m_Sunits;
    private string m_Svalue;

    // Constructs an EPlotProperty instance.

    public EPlotProperty(string name, string val)
    {
      m_Sname = name;
      m_Svalue = val;
      m_Stype = null;
      m_Sunits = null;
      m_Scategory = null;
    }

    // Constructs an EPlotProperty instance.

    public EPlotProperty()
    {
      m_Sname = null;
      m_Svalue = null;
      m_Stype = null;
      m_Sunits = null;
      m_Scategory = null;
    }

    // Accesses the category of a PlotProperty instance.

    public string Category
    {
      get
      {
        return m_Scategory;
      }

      // The property is effectively read-only. Assigning the current value is accepted and does
      // nothing, and any other value throws. The value can only be set through the constructor.
      set
      {
        if (value != m_Scategory)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the name of a PlotProperty instance.

    public string Name
    {
      get
      {
        return m_Sname;
      }

      set
      {
        if (value != m_Sname)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the type of a PlotProperty instance.

    public string Type
    {
      get
      {
        return m_Stype;
      }

      set
      {
        if (value != m_Stype)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the units of a PlotProperty instance.

    public string Units
    {
      get
      {
        return m_Sunits;
      }

      set
      {
        if (value != m_Sunits)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the value of a PlotProperty instance.

    public string Value
    {
      get
      {
        return m_Svalue;
      }

      set
      {
        if (value != m_Svalue)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }
  }

  public sealed class EPlotResource
  {
    // Defines the private member variables of EPlotResource.

    private string m_Smime;
    private string m_Spath;
    private string m_Srole;

    // Constructs an EPlotResource instance.

    public EPlotResource(string role, string mime, string path)
    {
      m_Smime = mime;
      m_Spath = path;
      m_Srole = role;
    }

    // Constructs an EPlotResource instance.

    public EPlotResource()
    {
      m_Srole = null;
      m_Smime = null;
      m_Spath = null;
    }

    // Accesses the MIME type of a EPlotResource instance.

    public string Mime
    {
      get
      {
        return m_Smime;
      }

      // The same read-only rule applies: an equal value is a no-op and a different value throws.
      set
      {
        if (value != m_Smime)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the path of a EPlotResource instance.

    public string Path
    {
      get
      {
        return m_Spath;
      }

      set
      {
        if (value != m_Spath)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the role of a EPlotResource instance.

    public string Role
    {
      get
      {
        return m_Srole;
      }

      set
      {
        if (value != m_Srole)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }
  }
}

namespace EvnoTec.ZaldeLix.Publishing
{
  // Wraps a Dwf3dNavigationTreeNode instance that represents the navigation tree node information of a 3D DWF export.

  [Wrapper("Ac3dDwfNavTreeNode")]
  public sealed class Dwf3dNavigationTreeNode : RXObject
  {
    internal unsafe Zc3dDwfNavTreeNode* GetImpObj()
    {
      // The managed wrapper's unmanaged pointer is reinterpreted as the node type.
      IntPtr pointer = UnmanagedObject;
      return (Zc3dDwfNavTreeNode*)pointer.ToPointer();
    }

    // Constructs a Dwf3dNavigationTreeNode instance to wrap an unmanaged pointer.
    // Used specifically for Marshalling inside the .NET system.

    internal Dwf3dNavigationTreeNode(IntPtr unmanagedPointer,bool autoDelete) : base (unmanagedPointer, autoDelete) { }

    // Accesses the children of a Dwf3dNavigationTreeNode instance.

    public Dwf3dNavigationTreeNodeCollection Children
    {
      get
      {
        // A new collection object is built on every read, each bound to this node.
        return new Dwf3dNavigationTreeNodeCollection(this);
      }
    }

    // Accesses the is block flag of a Dwf3dNavigationTreeNode instance.

    public unsafe bool IsBlock
    {
      set
      {
        // The native node is required. Setting the flag on a wrapper without one throws
        // InvalidOperationException.
        ZcMg3dDwfNavigationTreeNode* node = (ZcMg3dDwfNavigationTreeNode*)GetImpObj();
        if (node == null)
        {
          throw new InvalidOperationException();
        }
        UnmanagedDwf3dNavigationTreeNode.AcMg3dDwfNavigationTreeNode_SetIsBlock(node, value);
      }
    }

    // Accesses the is group flag of a Dwf3dNavigationTreeNode instance.

    public unsafe bool IsGroup
    {
      set
      {
        // The native node is required. Setting the flag on a wrapper without one throws
        // InvalidOperationException.
        ZcMg3dDwfNavigationTreeNode* node = (ZcMg3dDwfNavigationTreeNode*)GetImpObj();
        if (node == null)
        {
          throw new InvalidOperationException();
        }
        UnmanagedDwf3dNavigationTreeNode.AcMg3dDwfNavigationTreeNode_SetIsGroup(node, value);
      }
    }
  }
}

namespace EvnoTec.ZaldeLix.Publishing
{
  // Wraps a Dwf3dNavigationTreeNodeCollection instance that represents a collection of
  // Dwf3dNavigationTreeNode.

  public sealed class Dwf3dNavigationTreeNodeCollection
  {
    // Defines a private member variable of Dwf3dNavigationTreeNodeCollection.

    private Dwf3dNavigationTreeNode m_DNTNnode;

    // Constructs a Dwf3dNavigationTreeNodeCollection instance.
    // Used specifically for Marshalling inside the .NET system.

    internal Dwf3dNavigationTreeNodeCollection(Dwf3dNavigationTreeNode node)
    {
      m_DNTNnode = node;
    }
  }
}

namespace EvnoTec.ZaldeLix.Publishing
{
  // Wraps a DwfNode instance.

  public sealed class DwfNode
  {
    // Defines the private member variables of DwfNode.

    private int m_InodeId;
    private string m_SnodeName;

    // Constructs DwfNode instance.

    public DwfNode(System.Int32 nodeId, string nodeName)
    {
      m_InodeId = nodeId;
      m_SnodeName = nodeName;
    }

    // Constructs DwfNode instance.

    public DwfNode()
    {
      m_InodeId = 0;
      m_SnodeName = null;
    }

    // Accesses the ID of a DwfNode instance.

    public System.Int32 NodeId
    {
      get
      {
        return m_InodeId;
      }

      // An equal id is accepted and does nothing. Any other id throws, so the id is fixed by the
      // constructor.
      set
      {
        if (value != m_InodeId)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the name of a DwfNode instance.

    public string NodeName
    {
      get
      {
        return m_SnodeName;
      }

      set
      {
        if (value != m_SnodeName)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }
  }
}

namespace EvnoTec.ZaldeLix.Publishing
{
  public sealed class EPlotAttribute
  {
    // Defines the private member variables of EPlotAttribute.

    private string m_Sname;
    private string m_Sns;
    private string m_SnsUrl;
    private string m_Svalue;

    // Constructs an EPlotAttribute instance.

    public EPlotAttribute(string ns, string nsUrl, string name, string value)
    {
      m_Sname = name;
      m_Sns = ns;
      m_SnsUrl = nsUrl;
      m_Svalue = value;
    }

    // Constructs an EPlotAttribute instance.

    public EPlotAttribute()
    {
      m_Sname = null;
      m_Sns = null;
      m_SnsUrl = null;
      m_Svalue = null;
    }

    // Marks the member variables of EPlotAttribute as null indicating that no value has been provided for these members.

    private void setNull()
    {
      this.m_Sname = null;
      this.m_Sns = null;
      this.m_SnsUrl = null;
      this.m_Svalue = null;
    }

    // Accesses the name of a EPlotAttribute instance.

    public string Name
    {
      get
      {
        return m_Sname;
      }

      // Attribute fields are fixed at construction. Reassigning an equal value is accepted, and
      // anything else throws.
      set
      {
        if (value != m_Sname)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the namespace of a EPlotAttribute instance.

    public string Ns
    {
      get
      {
        return m_Sns;
      }

      set
      {
        if (value != m_Sns)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the namespace URL  of a EPlotAttribute instance.

    public string NsUrl
    {
      get
      {
        return m_SnsUrl;
      }

      set
      {
        if (value != m_SnsUrl)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the value  of a EPlotAttribute instance.

    public string Value
    {
      get
      {
        return m_Svalue;
      }

      set
      {
        if (value != m_Svalue)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }
  }

  // Wraps a collection of PlotAttribute.

  public sealed class EPlotAttributeCollection : System.Collections.ICollection
  {
    // Declares m_ALattributes as a member variable of EPlotAttributeCollection.

    private System.Collections.ArrayList m_ALattributes;

    // Constructs a EPlotAttributeCollection instance.
    // This constructor is invoked only by ExtractionReport.

    internal EPlotAttributeCollection()
    {
      this.m_ALattributes = new System.Collections.ArrayList();
    }

    // Adds a value to the EPlotAttributeCollection instance.

    public void Add(EPlotAttribute value)
    {
      // A null attribute is dropped without error, so Count can be lower than the number of Add
      // calls.
      if (null != value)
      {
        this.m_ALattributes.Add(value);
      }
    }

    // Clears the EPlotAttributeCollection.

    public void Clear()
    {
      this.m_ALattributes.Clear();
    }

    // Copies an array to the EPlotAttributeCollection instance.

    public void CopyTo(Array arr, int index)
    {
      // Element i goes to position index + i. For example, with 3 items and index 2, the items
      // fill slots 2, 3 and 4.
      for (int i = 0; i < this.Count; i++)
      {
        arr.SetValue(this.m_ALattributes[i], i+index);
      }
    }

    // Gets the enumerator for the EPlotAttributeCollection instance.

    public System.Collections.IEnumerator GetEnumerator()
    {
      return this.m_ALattributes.GetEnumerator();
    }

    // Gets the count of EPlotAttributeCollection.

    public int Count
    {
      get
      {
        return this.m_ALattributes.Count;
      }
    }

    // Gets the syncronization status of EPlotAttributeCollection instance.

    public bool IsSynchronized
    {
      get
      {
        // This collection has no synchronization, so callers must lock externally when it is
        // shared between threads.
        return false;
      }
    }

    // Gets the syncronization root of EPlotAttributeCollection instance.

    public object SyncRoot
    {
      get
      {
        // No synchronization root is provided, so there is no object here for callers to lock on.
        return null;
      }
    }

    // Accesses the indexer of the EPlotAttributeCollection instance.

    public EPlotAttribute this[int index]
    {
      get
      {
        return (EPlotAttribute)this.m_ALattributes[index];
      }

      set
      {
        // Accepted only for a non-null value and an index from 0 up to Count. Index equal to Count
        // appends, and other values are ignored without error.
        if ((null != value) && (index <= m_ALattributes.Count))
        {
          if (index < m_ALattributes.Count)
            this.m_ALattributes[index] = value;
          else
            this.m_ALattributes.Insert(index, value);
        }
      }
    }
  }
}

namespace EvnoTec.ZaldeLix.Publishing
{
  // Wraps a PropertyBag instance.

  public sealed class EPlotPropertyBag
  {
    // Defines the private member variables of EPlotPropertyBag.

    private string m_Sid;
    private string m_SnamespaceLocation;
    private string m_SnamespaceUrl;
    private EPlotPropertyCollection m_EPPCpropertyCollection;
    private System.Collections.Specialized.StringCollection m_SCreferences;

    // Constructs a PropertyBag instance.

    public EPlotPropertyBag(string id, string namespaceUrl, string namespaceLocation)
    {
      m_Sid = id;
      m_SnamespaceUrl = namespaceUrl;
      m_SnamespaceLocation = namespaceLocation;
      m_SCreferences = new System.Collections.Specialized.StringCollection();
      // Both collections always exist after construction, so Properties and References never
      // return null.
      m_EPPCpropertyCollection = new EPlotPropertyCollection();
    }

    // Constructs a PropertyBag instance.

    public EPlotPropertyBag()
    {
      m_Sid = null;
      m_SnamespaceUrl = null;
      m_SnamespaceLocation = null;
      // Both collections exist even when the bag is created empty.
      m_SCreferences = new System.Collections.Specialized.StringCollection();
      m_EPPCpropertyCollection = new EPlotPropertyCollection();
    }

    // Accesses the id of a PropertyBag instance.

    public string Id
    {
      get
      {
        return m_Sid;
      }

      // Id is fixed by the constructor. Only an equal value may be assigned.
      set
      {
        if (value != m_Sid)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the namespace location of a PropertyBag instance.

    public string NamespaceLocation
    {
      get
      {
        return m_SnamespaceLocation;
      }

      set
      {
        if (value != m_SnamespaceLocation)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the namespace URL of a PropertyBag instance.

    public string NamespaceUrl
    {
      get
      {
        return m_SnamespaceUrl;
      }

      set
      {
        if (value != m_SnamespaceUrl)
        {
          Exception e = new Exception();
          throw e;
        }
      }
    }

    // Accesses the properties of a PropertyBag instance.

    public EPlotPropertyCollection Properties
    {
      get
      {
        return m_EPPCpropertyCollection;
      }
    }

    // Accesses the resource references for a PropertyBag instance.

    public System.Collections.Specialized.StringCollection References
    {
      get
      {
        return m_SCreferences;
      }

      // The existing collection instance is kept and refilled, so references obtained earlier from
      // References see the new contents. Passing the bag's own collection clears it before
      // copying, which leaves it empty.
      set
      {
        m_SCreferences.Clear();
        for (int i = 0; i < value.Count; i++)
        {
          m_SCreferences.Add(value[i]);
        }
      }
    }
  }

  // Wraps a collection of PlotProperty.

  public sealed class EPlotPropertyCollection : System.Collections.ICollection
  {
    // Declares m_ALproperties as a member variable of EPlotPropertyCollection.

    private System.Collections.ArrayList m_ALproperties;

    // Constructs a EPlotPropertyCollection instance.
    // This constructor is invoked only by ExtractionReport and PropertyBag.

    internal EPlotPropertyCollection()
    {
      m_ALproperties = new System.Collections.ArrayList();
    }

    // Adds a value to the EPlotPropertyCollection instance.

    public void Add(EPlotProperty value)
    {
      // A null property is dropped without error.
      if (null != value)
      {
        m_ALproperties.Add(value);
      }
    }

    // Clears the EPlotPropertyCollection instance.

    public void Clear()
    {
      m_ALproperties.Clear();
    }

    // Copies an array to the EPlotPropertyCollection instance.

    public void CopyTo(Array array, int index)
    {
      for (int i = 0; i < this.Count; i++)
      {
        array.SetValue(m_ALproperties[i], i+index);
      }
    }

    // Gets the enumerator for the EPlotPropertyCollection instance.

    public System.Collections.IEnumerator GetEnumerator()
    {
      return m_ALproperties.GetEnumerator();
    }

    // Gets the count of EPlotPropertyCollection.

    public int Count
    {
      get
      {
        return m_ALproperties.Count;
      }
    }

    // Gets the synchronized state of EPlotPropertyCollection instance.

    public bool IsSynchronized
    {
      get
      {
        // This collection has no synchronization, so callers must lock externally when it is
        // shared between threads.
        return false;
      }
    }

    // Gets the syncronization root of EPlotPropertyCollection instance.

    public object SyncRoot
    {
      get
      {
        // No synchronization root is provided, so there is no object here for callers to lock on.
        return null;
      }
    }

    // Accesses the indexer of the EPlotPropertyCollection instance.

    public EPlotProperty this[int index]
    {
      get
      {
        return (EPlotProperty)this.m_ALproperties[index];
      }

      set
      {
        // Accepted only for a non-null value and an index up to Count. Index equal to Count
        // appends.
        if (null != value && index <= this.m_ALproperties.Count)
        {
          if (index < this.m_ALproperties.Count)
            this.m_ALproperties[index] = value;
          else
            this.m_ALproperties.Insert(index, value);
        }
      }
    }
  }
}

namespace EvnoTec.ZaldeLix.Windows
{
  // Colors dialog box.

  public sealed partial class ColorDialog
  {
    // Defines private member variables of ColorDialog.

    private bool m_BIncludeByBlockByLayer;
    private Color m_Ccolor;
    private ColorTabs m_CTtabs;

    // Flags that determine the avaiable tabs on the UI.

    [System.Flags]  
    public enum ColorTabs:int
    {
      /// <summary>
      /// The values are separate bits so they can be OR-ed together. All three together give 7.
      /// </summary>
      ColorBookTab = 4,
      TrueColorTab = 2,
      ACITab = 1
    }

    public ColorDialog()
		{
      m_BIncludeByBlockByLayer = true;
      m_Ccolor = null;
      // By default all three tabs are shown (4 | 2 | 1 = 7).
      m_CTtabs = ColorTabs.ColorBookTab | ColorTabs.TrueColorTab | ColorTabs.ACITab;
		}

    // Sets the tabs of ColorDialog instance.

    public void SetDialogTabs(ColorTabs value)
    {
      m_CTtabs = value;
    }

    // Displays a modal dialog box.

    public System.Windows.Forms.DialogResult ShowDialog()
    {
      System.Windows.Forms.DialogResult result;

      bool? res = ShowModal();

      // The modal result maps to OK only when it is true. False maps to Cancel.
      result=(res.Value ==true)
        ?System.Windows.Forms.DialogResult.OK:System.Windows.Forms.DialogResult.Cancel;

		  return (result);
    }

    // Gets the color selected at the instance of ColorDialog.
    
    public Color Color
    {
      get
      {
        return m_Ccolor;
      }
      set
      {
        m_Ccolor = value;
      }
    }

    public bool IncludeByBlockByLayer
    {
      get
      {
        return m_BIncludeByBlockByLayer;
      }

      set
      {
        m_BIncludeByBlockByLayer = value;
      }
    }
  }
}

namespace EvnoTec.ZaldeLix.Windows
{
  // Creates a MenuItem.

  public class MenuItem : Menu
  {
    public event EventHandler Click
	  {
    	add
      {
        m_EHpClickEvent += value;
      }

      remove
      {
        m_EHpClickEvent -= value;
      }
	  }

    // Defines the member variables of MenuItem.

    private bool m_Bchecked;
    private bool m_Benabled;
    private System.Drawing.Icon m_Iicon;
    internal uint m_Uid;
    private EventHandler m_EHpClickEvent;
    private string m_Stext;
    private string m_Svalue;
    private bool m_Bvisible;

    // Constructs a new MenuItem instance.

    public MenuItem(string value, System.Drawing.Icon icon)
    {
      m_Stext = value;
      m_Bvisible = true;
      m_Benabled = true;
      m_Bchecked = false;
      // A new item starts visible, enabled, unchecked and with id 0.
      m_Svalue = "";
      m_Uid = 0;
      m_Iicon = icon;
    }

    // Constructs a new MenuItem instance.

    public MenuItem(string value)
    {
      m_Stext = value;
      m_Bvisible = true;
      m_Benabled = true;
      m_Bchecked = false;
      m_Svalue = "";
      m_Uid = 0;
    }

    // Defines a member function of MenuItem.

    internal void FireClick(EventArgs e)
    {
      // Click is raised only when at least one handler is subscribed.
      if(m_EHpClickEvent != null)
      {
        m_EHpClickEvent(this, e);
      }
    }

    // Takes the arguments of an event to be processed.

    internal void OnCommand(uint id)
    {
      // A leaf item (no children) fires Click only when the command id equals its own id. An item
      // with children never fires itself and instead passes the id down to every child, so the
      // whole subtree is searched recursively.
      if(0 == m_ALmenuItems.Count)
      {
        if(id == m_Uid)
        {
          EventArgs e = EventArgs.Empty;

          if(m_EHpClickEvent != null)
          {
            m_EHpClickEvent(this, e);
          }
        }
      }
      else
      {
        // Each child is cast to MenuItem, so every entry in this list must be a MenuItem or the
        // cast throws.
        System.Collections.IEnumerator enumerate = m_ALmenuItems.GetEnumerator();

        while(enumerate.MoveNext())
        {
          ((MenuItem)enumerate.Current).OnCommand(id);
        }
      }
    }

    // Returns the checked state of MenuItem.

    public bool Checked
    {
      get
      {
        return m_Bchecked;
      }

      set
      {
        m_Bchecked = value;
      }
    }

    // Returns the enabled state of MenuItem.

    public bool Enabled
    {
      get
      {
        return m_Benabled;
      }

      set
      {
        m_Benabled = value;
      }
    }

    public System.Drawing.Icon Icon
    {
      get
      {
        return m_Iicon;
      }
      set
      {
        // Check the icon is 16 * 16.
        System.Drawing.Size size = new System.Drawing.Size(16,16);

        // Only a 16 by 16 icon is accepted. Any other size throws ArgumentException, and the
        // previous icon is kept.
        if (value.Size != size)
        {
          throw new ArgumentException("Icons must be 16x16 pixel in size.");
        }
        
        m_Iicon = value;
      }
    }

    // Gets and sets the text to be displayed in the popup menu .

    public string Text
    {
      get
      {
        return m_Stext;
      }

      set
      {
        m_Stext = value;
      }
    }

    public bool Visible
    {
      get
      {
        return m_Bvisible;
      }

      set
      {
        m_Bvisible = value;
      }
    }
  }
}

namespace EvnoTec.ZaldeLix.Windows
{
  // Pops up a dialog box to allow you to select a line type.

  public sealed partial class LinetypeDialog
  {
    // Defines the member variables of LinetypeDialog.

    private bool m_BIncludeByBlockByLayer;
    private ObjectId m_OIlinetype;

    // Constructs a LinetypeDialog instance.

    public LinetypeDialog()
		{
      // No linetype is selected until one is assigned.
      ObjectId idNull = ObjectId.Null;

      m_OIlinetype = idNull;
		}

    // Displays a modal dialog box.
    
		public System.Windows.Forms.DialogResult ShowDialog()
		{
      System.Windows.Forms.DialogResult result;

      bool resBool = true;

      // A true modal result maps to OK, and any other result maps to Cancel.
      result = (this.ShowModal() == resBool)
        ? System.Windows.Forms.DialogResult.OK : System.Windows.Forms.DialogResult.Cancel;

		  return (result);
    }

    // Gets the value of whether to include ByBlock and ByLayer in at Include ByBlockByLayer field the LinetypeDialog.
 
    public bool IncludeByBlockByLayer
    {
      get
      {
        return m_BIncludeByBlockByLayer;
      }

      set
      {
        m_BIncludeByBlockByLayer = value;
      }
    }

    // Gets the ObjectId of the linetype selected in the LinetypeDialog.
    
    public ObjectId Linetype
    {
      get
      {
        return m_OIlinetype;
      }

      set
      {
        m_OIlinetype = value;
      }
    }
  }
}

namespace EvnoTec.ZaldeLix.Windows
{
  // Pops up a dialog box to allow you to select a line weight.

  public sealed partial class LineWeightDialog
  {
    // Defines the member variables of LineWeightDialog.

    private bool m_BIncludeByBlockByLayer;
    private LineWeight m_LWlineWeight;

    // Construct a LineWeightDialog instance.

    public LineWeightDialog()
		{
		}

    public System.Windows.Forms.DialogResult ShowDialog()
    {
      System.Windows.Forms.DialogResult result;

      bool resBool = true;

      // A true modal result maps to OK, and any other result maps to Cancel.
      result = (this.ShowModal() == resBool)
        ? System.Windows.Forms.DialogResult.OK : System.Windows.Forms.DialogResult.Cancel;

		  return (result);
    }

    // Gets the value of whether to include ByBlock and ByLayer in the LineWeightDialog.

    public bool IncludeByBlockByLayer
    {
      get
      {
        return m_BIncludeByBlockByLayer;
      }

      set
      {
        m_BIncludeByBlockByLayer = value;
      }
    }

    public LineWeight LineWeight
    {
      get
      {
        return m_LWlineWeight;
      }

      set
      {
        m_LWlineWeight = value;
      }
    }
  }
}
