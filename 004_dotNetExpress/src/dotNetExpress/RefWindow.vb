' Builds a reference manager window that reads drawing files and lists what each one refers to:
' images, plot configurations, plot styles, fonts, shapes and external references. Each drawing is
' read into a separate database, and what it refers to becomes rows in AllList and nodes in the
' flat list treeViewItems. ShowTreeView rebuilds the bound hierarchy from that flat list by
' matching each node's Parent.ID to a node ID, grouped either by drawing or by reference type, and
' selecting a node filters AllList into the list view. The edit and find-and-replace dialogs
' change SavedPath in memory, recompute status and set CFlag; Apply Changes then reopens each
' affected host drawing, writes the new paths and saves it. nextNodeID hands out IDs and must give
' All Drawings the ID 1, because many checks treat Parent.ID 1 as drawing level and 0 as the root,
' while AddedFiles holds the upper-cased paths already read and so stops repeated reads and ends
' nested xref recursion.
Imports System.Collections.ObjectModel
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.Runtime
Imports EvnoTec.ZaldeLix.GraphicsInterface
Imports EvnoTec.ZaldeLix.Geometry
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports dotNetExpress.Utils

Namespace dotNetExpress
Partial Public Class RefWindow
    Public m_Container As FormContainer
    ''' <summary>
    ''' One row per reference found in the added drawings, of every type. It feeds the filtered list
    ''' view, the CSV and XML export and Apply Changes; ProcessRefManager appends a drawing's rows
    ''' only after that drawing has been read through to its commit.
    ''' </summary>
    Public AllList As New ObservableCollection(Of ObjectDatas)()   'all xref datas list
    ''' <summary>
    ''' Flat list of every tree node; the hierarchy lives in each node's Parent object and ID, not
    ''' in Children. Index 0 is expected to be the All Drawings node, which ProcessRefManager uses
    ''' as the parent of new drawing nodes and ShowTreeView reads as the root.
    ''' </summary>
    Private treeViewItems As New ObservableCollection(Of PropertyNodeItem)  'tree node items
    ''' <summary>
    ''' Upper-cased full paths of the drawings already read. ProcessRefManager returns early for any
    ''' path in here, which blocks duplicate drawing nodes and ends nested xref recursion; every
    ''' lookup upper-cases its own path before comparing.
    ''' </summary>
    Private AddedFiles As New ObservableCollection(Of String)    'added drawings list
    ''' <summary>
    ''' Next free node ID. It only grows until RemoveAllDrawings_Click resets it, and IDs taken
    ''' during a failed read are not handed out again. It starts at 1 so that InitTreeView gives All
    ''' Drawings the ID 1 that the drawing-level checks look for.
    ''' </summary>
    Private nextNodeID As Integer = 1   'id number
    ''' <summary>
    ''' TreeViewItem under the last right-click, used by the Expand Branch and Collapse Branch
    ''' handlers; it stays Nothing until a node has been right-clicked.
    ''' </summary>
    Private selectedTreeViewItem As TreeViewItem


    ''' <summary>
    ''' True shows the tree grouped by drawing, False grouped by reference type; the setter keeps
    ''' the check marks of all four context menus in step.
    ''' </summary>
    Private m_ViewFlag As Boolean = True
    Public Property ViewFlag() As Boolean
        Get
            Return m_ViewFlag
        End Get
        Set(ByVal value As Boolean)
            m_ViewFlag = value

            setCheckedWithViewFlag(value)
        End Set
    End Property

    ''' <summary>
    ''' In drawing view, True labels drawing nodes with their full path and False with the file name
    ''' only; the setter updates the matching menu check marks.
    ''' </summary>
    Private m_ShowFlag As Boolean = True
    Public Property ShowFlag() As Boolean
        Get
            Return m_ShowFlag
        End Get
        Set(ByVal value As Boolean)
            m_ShowFlag = value

            setCheckedWithShowFlag(value)
        End Set
    End Property

    ''' <summary>
    ''' Sets button, column and menu texts from FromZRX.LoadRes, each call passing a resource number
    ''' together with English text. It must run after InitializeComponent, because the controls and
    ''' the context-menu resources exist only from then on.
    ''' </summary>
    Private Sub initRes()
        Me.AddDrawing.Content = FromZRX.LoadRes(285, "Add Drawing")
        Me.ExpReport.Content = FromZRX.LoadRes(401, "Export Report")
        Me.editPaths.Content = FromZRX.LoadRes(286, "Edit Selected Paths")
        Me.findAndreplace.Content = FromZRX.LoadRes(287, "Find and Replace")
        Me.applyChanges.Content = FromZRX.LoadRes(288, "Apply Changes")
        Me.colType.Header = FromZRX.LoadRes(289, "Type")
        Me.colStatus.Header = FromZRX.LoadRes(290, "Status")
        Me.colFName.Header = FromZRX.LoadRes(291, "File Name")
        Me.colRName.Header = FromZRX.LoadRes(292, "Reference Name")
        Me.colSPath.Header = FromZRX.LoadRes(293, "Saved Path")
        Me.colFPath.Header = FromZRX.LoadRes(294, "Found Path")
        Me.colHDwg.Header = FromZRX.LoadRes(295, "Host Drawing")
        Me.colHVer.Header = FromZRX.LoadRes(296, "Host Version")
        '>>context Menu
        initNoDWGMenu()
        initDefaultMenu()
        initRootMenu()
        initDrawingMenu()
        initHasChildrenMenu()
    End Sub
    ''' <summary>
    ''' The context menus come from the window resources and are addressed by position, so these
    ''' indexes must follow the order of the items in each menu resource. The positions skipped in
    ''' the longer menus line up with the '--- group marks and are not touched here.
    ''' </summary>
    Private Sub initNoDWGMenu()
        Dim tempCtxMenu As ContextMenu = CType(Me.Resources("NoDWGMenu"), ContextMenu)
        tempCtxMenu.Items(0).Header = FromZRX.LoadRes(404, "Add Drawings")  'NoDWG -About Drawing until update xref information.
    End Sub
    Private Sub initDefaultMenu()
        Dim tempCtxMenu As ContextMenu = CType(Me.Resources("DefaultMenu"), ContextMenu)
        Dim tempMenuItem As MenuItem = CType(tempCtxMenu.Items(0), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(404, "Add Drawings")

        tempMenuItem = CType(tempCtxMenu.Items(1), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(405, "Expand All")

        tempMenuItem = CType(tempCtxMenu.Items(2), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(406, "Collapse All")

        '---
        tempMenuItem = CType(tempCtxMenu.Items(4), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(402, "View Drawings")

        tempMenuItem = CType(tempCtxMenu.Items(5), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(400, "View References")

        '---
        tempMenuItem = CType(tempCtxMenu.Items(7), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(403, "Show full path in tree")
    End Sub
    Private Sub initRootMenu()
        Dim tempCtxMenu As ContextMenu = CType(Me.Resources("RootMenu"), ContextMenu)
        Dim tempMenuItem As MenuItem = CType(tempCtxMenu.Items(0), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(404, "Add Drawings")

        tempMenuItem = CType(tempCtxMenu.Items(1), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(407, "Remove All Drawings")

        tempMenuItem = CType(tempCtxMenu.Items(2), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(408, "Expand Branch")

        tempMenuItem = CType(tempCtxMenu.Items(3), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(409, "Collapse Branch")

        tempMenuItem = CType(tempCtxMenu.Items(4), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(405, "Expand All")

        tempMenuItem = CType(tempCtxMenu.Items(5), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(406, "Collapse All")  'Root

        '---
        tempMenuItem = CType(tempCtxMenu.Items(7), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(402, "View Drawings")

        tempMenuItem = CType(tempCtxMenu.Items(8), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(400, "View References")

        '---
        tempMenuItem = CType(tempCtxMenu.Items(10), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(403, "Show full path in tree")
    End Sub
    Private Sub initDrawingMenu()
        Dim tempCtxMenu As ContextMenu = CType(Me.Resources("DrawingMenu"), ContextMenu)
        Dim tempMenuItem As MenuItem = CType(tempCtxMenu.Items(0), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(404, "Add Drawings")

        tempMenuItem = CType(tempCtxMenu.Items(1), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(410, "Remove Drawing")

        tempMenuItem = CType(tempCtxMenu.Items(2), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(408, "Expand Branch")

        tempMenuItem = CType(tempCtxMenu.Items(3), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(409, "Collapse Branch")

        tempMenuItem = CType(tempCtxMenu.Items(4), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(405, "Expand All")

        tempMenuItem = CType(tempCtxMenu.Items(5), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(406, "Collapse All")  'Drawing

        '---
        tempMenuItem = CType(tempCtxMenu.Items(7), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(402, "View Drawings")

        tempMenuItem = CType(tempCtxMenu.Items(8), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(400, "View References")

        '---
        tempMenuItem = CType(tempCtxMenu.Items(10), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(403, "Show full path in tree")

        '---
        tempMenuItem = CType(tempCtxMenu.Items(12), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(411, "Properties...")
    End Sub
    Private Sub initHasChildrenMenu()
        Dim tempCtxMenu As ContextMenu = CType(Me.Resources("HasChildrenMenu"), ContextMenu)
        Dim tempMenuItem As MenuItem = CType(tempCtxMenu.Items(0), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(404, "Add Drawings")

        tempMenuItem = CType(tempCtxMenu.Items(1), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(408, "Expand Branch")

        tempMenuItem = CType(tempCtxMenu.Items(2), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(409, "Collapse Branch")

        '---
        tempMenuItem = CType(tempCtxMenu.Items(3), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(405, "Expand All")

        tempMenuItem = CType(tempCtxMenu.Items(4), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(406, "Collapse All")    'HasChildren

        '---
        tempMenuItem = CType(tempCtxMenu.Items(6), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(402, "View Drawings")

        tempMenuItem = CType(tempCtxMenu.Items(7), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(400, "View References")

        '---
        tempMenuItem = CType(tempCtxMenu.Items(9), MenuItem)
        tempMenuItem.Header = FromZRX.LoadRes(403, "Show full path in tree")
    End Sub

    ''' <summary>
    ''' Mirrors ViewFlag into every menu: View Drawings is checked when flag is True and View
    ''' References when it is False, and Show full path in tree is enabled only in drawing view, the
    ''' one view that uses ShowFlag. Each menu has its own indexes because the items in front of
    ''' them differ, e.g. 4, 5 and 7 in DefaultMenu against 7, 8 and 10 in RootMenu.
    ''' </summary>
    Private Sub setCheckedWithViewFlag(flag As Boolean)
        Dim CtxMenu As ContextMenu = CType(Me.Resources("DefaultMenu"), ContextMenu)
        CtxMenu.Items(4).IsChecked = flag
        CtxMenu.Items(5).IsChecked = Not flag
        CtxMenu.Items(7).IsEnabled = flag

        CtxMenu = CType(Me.Resources("RootMenu"), ContextMenu)
        CtxMenu.Items(7).IsChecked = flag
        CtxMenu.Items(8).IsChecked = Not flag
        CtxMenu.Items(10).IsEnabled = flag

        CtxMenu = CType(Me.Resources("DrawingMenu"), ContextMenu)
        CtxMenu.Items(7).IsChecked = flag
        CtxMenu.Items(8).IsChecked = Not flag
        CtxMenu.Items(10).IsEnabled = flag

        CtxMenu = CType(Me.Resources("HasChildrenMenu"), ContextMenu)
        CtxMenu.Items(6).IsChecked = flag
        CtxMenu.Items(7).IsChecked = Not flag
        CtxMenu.Items(9).IsEnabled = flag
    End Sub
    ''' <summary>
    ''' Checks or clears Show full path in tree in each menu, at the same index that
    ''' setCheckedWithViewFlag enables or disables.
    ''' </summary>
    Private Sub setCheckedWithShowFlag(flag As Boolean)
        Dim CtxMenu As ContextMenu = CType(Me.Resources("DefaultMenu"), ContextMenu)
        CtxMenu.Items(7).IsChecked = flag

        CtxMenu = CType(Me.Resources("RootMenu"), ContextMenu)
        CtxMenu.Items(10).IsChecked = flag

        CtxMenu = CType(Me.Resources("DrawingMenu"), ContextMenu)
        CtxMenu.Items(10).IsChecked = flag

        CtxMenu = CType(Me.Resources("HasChildrenMenu"), ContextMenu)
        CtxMenu.Items(9).IsChecked = flag
    End Sub


    Public Sub New()
        InitializeComponent()

        ' initRes needs the controls and menu resources created by InitializeComponent just above.
        initRes()

        MetroStyleBusyIndicator.ThreadWork.m_NeedShow = True  'use multithread thing 
        ' These four stay disabled until the data they act on exists: ExpReport once AllList has
        ' rows, the two path buttons once a list row is selected, and applyChanges once a path has
        ' been edited.
        Me.ExpReport.IsEnabled = False
        Me.editPaths.IsEnabled = False
        Me.findAndreplace.IsEnabled = False
        Me.applyChanges.IsEnabled = False

        ' Set through the properties, not the backing fields, so that the context menus get their
        ' check marks.
        Me.ViewFlag = True
        Me.ShowFlag = True
        ' InitTreeView must run first, because ShowTreeView reads treeViewItems(0) as the root.
        InitTreeView()
        ShowTreeView()
    End Sub

    ''' <summary>
    ''' "All Drawings" takes ID 1 only if nextNodeID is still 1; after this nextNodeID is 2.
    ''' </summary>
    Public Sub InitTreeView()
        Dim tRootItem As New PropertyNodeItem()
        ' The dummy parent with ID 0 marks All Drawings as the top node. The selection handler
        ' recognises the root by Parent.ID = 0 and drawing nodes by Parent.ID = 1.
        tRootItem.ID = 0
        Dim propItemAllDrawing = New PropertyNodeItem()
        propItemAllDrawing.DisplayName = FromZRX.LoadRes(265, "All Drawings")
        propItemAllDrawing.ID = nextNodeID
        propItemAllDrawing.Parent = tRootItem
        propItemAllDrawing.IsExpanded = True
        treeViewItems.Add(propItemAllDrawing)
        nextNodeID += 1      ': nextNodeID = 2
    End Sub
    Public Sub ShowTreeView()
        ' Builds a new hierarchy on every call and rebinds tvProperties, so the expansion and
        ' selection of the visible tree do not survive it. Drawing view takes its nodes from
        ' treeViewItems; reference view takes them from a temporary list made by
        ' BuilditemTreeList, which nothing keeps afterwards.
        Dim treeNodeList As New ObservableCollection(Of PropertyNodeItem)

        Dim rootItem As New PropertyNodeItem  'root item
        ' Drawing nodes, found by Parent.ID = 1, have their DisplayName rewritten in treeViewItems
        ' itself, so the new label outlasts this call. Example: FullPathStr C:\work\plan.dwg is
        ' shown as C:\work\plan.dwg with ShowFlag True and as plan.dwg with ShowFlag False.
        If ViewFlag Then   '---View Drawings mode
            If ShowFlag Then  '---Full path
                Dim itemNode As PropertyNodeItem
                For Each itemNode In treeViewItems
                    If itemNode.Parent.ID = 1 Then 'parent - All Drawings
                        itemNode.DisplayName = itemNode.FullPathStr   'replace name with full path
                    End If
                Next
            Else '---File name
                Dim itemNode As PropertyNodeItem
                For Each itemNode In treeViewItems
                    If itemNode.Parent.ID = 1 Then 'parent - All Drawings
                        itemNode.DisplayName = IO.Path.GetFileName(itemNode.FullPathStr) 'get file name
                    End If
                Next
            End If
            ' The root is a new object carrying the All Drawings ID, so ForeachPropertyNode hangs
            ' copies of all nodes with Parent.ID 1 beneath it.
            rootItem.DisplayName = treeViewItems(0).DisplayName '"All Drawings"
            rootItem.ID = treeViewItems(0).ID '1
            rootItem.Parent = treeViewItems(0).Parent '0
            rootItem.IsExpanded = True

            ForeachPropertyNode(rootItem)
            ' With no drawing nodes, a placeholder with ID 2 is added. It also goes into
            ' treeViewItems, so the next rebuild copies it instead of adding a second one, and
            ' ProcessRefManager drops it when the first drawing is merged.
            If rootItem.Children.Count = 0 Then ' no children
                Dim noDWGOpenItem = New PropertyNodeItem()
                noDWGOpenItem.DisplayName = FromZRX.LoadRes(266, "No drawings added")
                noDWGOpenItem.ID = 2
                noDWGOpenItem.Parent = rootItem
                noDWGOpenItem.IsExpanded = False
                rootItem.Children.Add(noDWGOpenItem)
                treeViewItems.Add(noDWGOpenItem)
            End If

            treeNodeList.Add(rootItem)

            ' Runs on the displayed copy once the whole tree is built, so that every xref leaf can
            ' be checked against drawings that are already in the tree.
            Me.CircleFlag(treeNodeList)  'circle reference process
        ElseIf Not ViewFlag Then  '---View References mode
            ' Reference view: the list is built with its own local IDs, so nothing here touches
            ' treeViewItems or nextNodeID, and the placeholder goes only into the local list.
            Dim itemTreeList As New ObservableCollection(Of PropertyNodeItem)
            BuilditemTreeList(itemTreeList)
            rootItem.DisplayName = itemTreeList(0).DisplayName
            rootItem.ID = itemTreeList(0).ID
            rootItem.Parent = itemTreeList(0).Parent
            rootItem.IsExpanded = True

            ForeachSubPropertyNode(rootItem, itemTreeList)
            If rootItem.Children.Count = 0 Then ' no children
                Dim noDWGOpenItem = New PropertyNodeItem()
                noDWGOpenItem.DisplayName = FromZRX.LoadRes(266, "No drawings added")
                noDWGOpenItem.ID = 2
                noDWGOpenItem.Parent = rootItem
                noDWGOpenItem.IsExpanded = False
                rootItem.Children.Add(noDWGOpenItem)
                itemTreeList.Add(noDWGOpenItem)
            End If

            treeNodeList.Add(rootItem)
        End If

        ' Binding a new collection replaces the whole visible tree at once.
        tvProperties.ItemsSource = treeNodeList
    End Sub
    Private Sub CircleFlag(ByRef itemList As ObservableCollection(Of PropertyNodeItem))
        ' Walks the displayed tree depth first. A node that has children is only descended into. A
        ' leaf whose parent is named Xrefs gets a Circular reference child for each matching
        ' AllList row, and that row is flagged IsCircle, which makes findList stop following it.
        Dim newPList As New ObservableCollection(Of PropertyNodeItem)  'new branch rooted branch nodes
        Dim eachItem As PropertyNodeItem

        For Each eachItem In itemList   'once for each branch node item (drawing name node) with child=True
            'check if this item(node) has children
            If eachItem.Children.Count <> 0 Then    'has children
                'process its children recursively
                Dim subNode As PropertyNodeItem
                For Each subNode In eachItem.Children

                    Dim subTempList As New ObservableCollection(Of PropertyNodeItem)
                    subTempList.Add(subNode)
                    CircleFlag(subTempList)
                Next
            ElseIf eachItem.Children.Count = 0 And eachItem.Parent.DisplayName = FromZRX.LoadRes(273, "Xrefs") Then
                For Each datas As ObjectDatas In AllList  'each xref item
                    'DisplayName - ReferenceName,  FullPathStr - Filename
                    If datas.ReferenceName = eachItem.DisplayName And Not datas.status = FromZRX.LoadRes(276, "Not Found") AndAlso datas.IsLoaded Then
                        ' The marker is also stored in treeViewItems with a fresh ID, under the
                        ' displayed leaf, whose ID equals that of the stored leaf. The next
                        ' ShowTreeView therefore copies the marker back, the leaf then has
                        ' children, and it is not marked a second time.
                        Dim newItem = New PropertyNodeItem()
                        newItem.DisplayName = FromZRX.LoadRes(412, "Circular reference")
                        newItem.ID = nextNodeID
                        newItem.Parent = eachItem
                        eachItem.Children.Add(newItem)
                        newPList.Add(newItem)
                        treeViewItems.Add(newItem)  'allitems
                        datas.IsCircle = True
                        nextNodeID += 1
                    End If
                Next

            End If
        Next

        'add newPList in itemlist
        Dim eachNPItem As PropertyNodeItem
        ' New markers are appended to the list that was passed in; in recursive calls that is the
        ' one-node list made by the caller.
        For Each eachNPItem In newPList
            itemList.Add(eachNPItem)
        Next
    End Sub

    ''' <summary>
    ''' Builds the flat list for the references view: a root with ID 1 under a dummy ID 0, one node
    ''' per type in order of first appearance, then one node per file name. These IDs are local and
    ''' restart at 1, independent of nextNodeID, so the XAML triggers on ID 1 and Parent.ID 1 also apply to
    ''' this root and its type nodes.
    ''' </summary>
    Private Sub BuilditemTreeList(ByRef itemTreeList As ObservableCollection(Of PropertyNodeItem))
        ' The first pass collects the distinct types in first-seen order and keeps the first row
        ' for each distinct FileName, matched exactly. Example: rows (Fonts, a.shx), (Shapes,
        ' a.shx) and (Xrefs, b.dwg) give the types Fonts, Shapes and Xrefs but only the rows for
        ' a.shx and b.dwg, so a.shx is listed under Fonts alone and Shapes shows no file.
        Dim typeNameList As New List(Of String)
        Dim nodeID As Integer
        Dim tempFilenameList As New List(Of String)
        Dim tempAllList As New ObservableCollection(Of ObjectDatas)
        Dim eachDatas As ObjectDatas
        For Each eachDatas In AllList
            If Not typeNameList.Contains(eachDatas.Type) Then
                typeNameList.Add(eachDatas.Type)
            End If
            If Not tempFilenameList.Contains(eachDatas.FileName) Then '"FileName"
                tempFilenameList.Add(eachDatas.FileName)
                tempAllList.Add(eachDatas)
            End If
        Next

        ' IDs run from 1 in creation order: the root, then each type followed by its files. With
        ' Fonts holding two files and Xrefs one, the IDs are root 1, Fonts 2, its files 3 and 4,
        ' Xrefs 5 and its file 6.
        nodeID = 1
        Dim xrefItem = New PropertyNodeItem()
        xrefItem.DisplayName = FromZRX.LoadRes(400, "View References")
        xrefItem.ID = 1
        Dim baseItem = New PropertyNodeItem()
        baseItem.ID = 0
        xrefItem.Parent = baseItem
        xrefItem.IsExpanded = True
        itemTreeList.Add(xrefItem)
        nodeID += 1
        For Each typeName As String In typeNameList
            Dim typeItem = New PropertyNodeItem()
            typeItem.DisplayName = typeName
            typeItem.ID = nodeID
            typeItem.Parent = xrefItem
            typeItem.IsExpanded = True
            itemTreeList.Add(typeItem)
            nodeID += 1
            For Each datas As ObjectDatas In tempAllList
                If datas.Type = typeName Then
                    Dim fileItem = New PropertyNodeItem()
                    fileItem.DisplayName = datas.FileName     'FileName
                    fileItem.ID = nodeID
                    fileItem.Parent = typeItem
                    fileItem.IsExpanded = True
                    itemTreeList.Add(fileItem)
                    nodeID += 1
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Recursively builds the visible tree from the flat list. For each stored node whose Parent.ID
    ''' equals node.ID it makes a collapsed copy, fills in that copy's children first and then
    ''' attaches it. The copy keeps the stored node's ID and its Parent object, which the selection
    ''' handler depends on.
    ''' </summary>
    Private Sub ForeachPropertyNode(node As PropertyNodeItem)
        If treeViewItems.Count > 0 Then
            For Each eachitem In treeViewItems
                If eachitem.Parent.ID = node.ID Then
                    Dim newitem = New PropertyNodeItem
                    newitem.DisplayName = eachitem.DisplayName
                    newitem.ID = eachitem.ID
                    newitem.Parent = eachitem.Parent
                    newitem.IsExpanded = False

                    ' Drawing and xref nodes carry a path over to their copy; category nodes such
                    ' as Fonts are created without one.
                    If eachitem.FullPathStr <> Nothing Then newitem.FullPathStr = eachitem.FullPathStr
                    ForeachPropertyNode(newitem)
                    node.Children.Add(newitem)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same walk as ForeachPropertyNode, but over the reference-view list; FullPathStr is not
    ''' copied because these nodes are never given one.
    ''' </summary>
    Private Sub ForeachSubPropertyNode(node As PropertyNodeItem, itemTreeList As ObservableCollection(Of PropertyNodeItem))
        If itemTreeList.Count > 0 Then
            For Each eachitem In itemTreeList
                If eachitem.Parent.ID = node.ID Then
                    Dim newitem = New PropertyNodeItem
                    newitem.DisplayName = eachitem.DisplayName
                    newitem.ID = eachitem.ID
                    newitem.Parent = eachitem.Parent
                    newitem.IsExpanded = False
                    ForeachSubPropertyNode(newitem, itemTreeList)
                    node.Children.Add(newitem)
                End If
            Next
        End If
    End Sub

    Private Sub AddDrawing_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles AddDrawing.Click
        ' Multi-select file dialog for dwg files; the ShowDialog result is compared by its text
        ' OK.
        Dim OpenFile As New EvnoTec.ZaldeLix.Windows.OpenFileDialog(FromZRX.LoadRes(306, "Reference Manager"), vbNullString, "dwg", "", EvnoTec.ZaldeLix.Windows.OpenFileDialog.OpenFileDialogFlags.AllowMultiple)
        If OpenFile.ShowDialog.ToString = "OK" Then

            Me.Cursor = System.Windows.Input.Cursors.Wait
            Dim autoAdd As Boolean = False
            Dim eachdialogResult As Forms.DialogResult
            ' Asked once for the whole batch: Yes also opens every xref that is found, to any
            ' depth, through nestedSub.
            eachdialogResult = Windows.MessageBox.Show(FromZRX.LoadRes(267, "Would you like to add all xrefs automatically regardless of nesting level?"), FromZRX.LoadRes(306, "Reference Manager"), Windows.MessageBoxButton.YesNo)
            If eachdialogResult = Forms.DialogResult.Yes Then
                autoAdd = True
            End If

            MetroStyleBusyIndicator.ThreadWork.ShowLoading()

            Dim file() As String

            file = OpenFile.GetFilenames ' Gets all the files

            For Each item In file
                ' Accepts a name only when .dwg, in any case, is its last four characters and its
                ' upper-cased path is not yet in AddedFiles. Example: plan.DWG passes and
                ' plan.dwg.bak fails; a file added earlier is skipped here, and ProcessRefManager
                ' would also return early for it.
                If item <> "" AndAlso item.LastIndexOf(".dwg", StringComparison.CurrentCultureIgnoreCase) = item.Length - 4 AndAlso Not AddedFiles.Contains(item.ToUpper()) Then
                    Dim temp As New ObservableCollection(Of ObjectDatas)
                    ' temp receives the xref rows of this drawing, which nestedSub then opens when
                    ' automatic adding was chosen.
                    ProcessRefManager(item, temp)
                    If autoAdd Then
                        nestedSub(temp, item)
                    End If

                End If
            Next

            ' The tree is rebuilt once for the whole batch, so CircleFlag sees all the new
            ' drawings together.
            ShowTreeView()
            Me.Cursor = System.Windows.Input.Cursors.Arrow
            MetroStyleBusyIndicator.ThreadWork.CloseLoading()
            ' Export needs rows; AllList stays empty when every selected file failed to open.
            If AllList.Count <> 0 Then
                Me.ExpReport.IsEnabled = True
            End If
        End If
    End Sub

    Private Sub ExpReport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ExpReport.Click
        ' Writes AllList either as CSV, filter index 1, or as XML built from the drawing nodes of
        ' the tree.
        Dim SaveDlg As New System.Windows.Forms.SaveFileDialog()
        SaveDlg.InitialDirectory = ("c:\\")
        SaveDlg.DefaultExt = (".csv")
        SaveDlg.Filter = ("(*.csv)|*.csv|(*.xml)|*.xml")
        SaveDlg.FileName = ("Report1")
        SaveDlg.FilterIndex = (1)
        SaveDlg.RestoreDirectory = (True)
        SaveDlg.Title = FromZRX.LoadRes(401, "Export Report")

        If SaveDlg.ShowDialog.ToString() = "OK" Then

            Dim filename As String = SaveDlg.FileName
            ' Header and rows use the same column order: host drawing, type, status, file name,
            ' reference name, saved path, found path and host version. Fields are joined with
            ' commas as they stand, and the file is overwritten, because append is False, in the
            ' system default encoding.
            If SaveDlg.FilterIndex = 1 Then  'csv file
                Dim AppendFlag As Boolean = False
                Dim textWriter As New System.IO.StreamWriter(filename, AppendFlag, System.Text.Encoding.[Default])
                textWriter.WriteLine(String.Join(",", FromZRX.LoadRes(295, "Host Drawing"), FromZRX.LoadRes(289, "Type"), FromZRX.LoadRes(290, "Status"), FromZRX.LoadRes(291, "File Name"), FromZRX.LoadRes(292, "Reference Name"), FromZRX.LoadRes(293, "Saved Path"), FromZRX.LoadRes(294, "Found Path"), FromZRX.LoadRes(296, "Host Version")))

                For Each Sitem As ObjectDatas In AllList
                    textWriter.WriteLine(String.Join(",", Sitem.HostDrawing, Sitem.Type, Sitem.status, Sitem.FileName, Sitem.ReferenceName, Sitem.SavedPath, Sitem.FoundPath, Sitem.HostVersion))

                Next
                textWriter.Flush()
                textWriter.Close()
            Else
                'xml file
                Dim ReportRoot As New XmlObjectData.Report()

                'get all reference fileName out
                Dim subTreeViewItems As New List(Of PropertyNodeItem)   'new branch rooted branch nodes
                ' treeViewItems is split into drawing nodes, with Parent.ID 1, and all nodes below
                ' drawing level; All Drawings, whose parent ID is 0, goes into neither list.
                Dim drawTreeNodes As New List(Of PropertyNodeItem)
                'only choose those TreeNodes drawing as root
                For Each TreeNodeItem As PropertyNodeItem In treeViewItems
                    If TreeNodeItem.Parent.ID = 1 Then
                        drawTreeNodes.Add(TreeNodeItem)
                    ElseIf TreeNodeItem.Parent.ID <> 0 Then
                        'remove all dummy root id not 0
                        subTreeViewItems.Add(TreeNodeItem)
                    End If
                Next

                ' One Drawing element per drawing node; detailReference fills in its reference
                ' groups and nested xrefs.
                For Each dwgItem As PropertyNodeItem In drawTreeNodes
                    Dim xmlDraw As New XmlObjectData.Drawing()
                    detailReference(subTreeViewItems, dwgItem, xmlDraw)
                    ReportRoot.Drawings.Add(xmlDraw)
                Next

                Dim helper As New XmlObjectData.XmlHelper()
                ' XmlHelper serialises the report object to the chosen file in UTF-8.
                helper.XmlSerializeToFile(ReportRoot, filename, System.Text.Encoding.UTF8)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each child of dwgItem, matched by object identity, it makes one References group named
    ''' after that child, such as Fonts or Xrefs. The group is filled with the AllList rows whose
    ''' HostDrawing equals dwgItem.FullPathStr exactly and whose Type equals the group name. A row
    ''' for a loaded, found xref is expanded by calling this method on each node whose text equals
    ''' the reference name, with the new Reference as the target, so nested drawings sit inside
    ''' their reference.
    ''' </summary>
    Private Sub detailReference(tempList As List(Of PropertyNodeItem), dwgItem As PropertyNodeItem, ByRef drawing As XmlObjectData.Drawing)

        For Each tempItem As PropertyNodeItem In tempList
            If tempItem.Parent Is dwgItem Then
                'type 
                Dim typeRef As New XmlObjectData.References()
                Dim tempRefs As New List(Of XmlObjectData.Reference)
                For Each ReferenceFile As ObjectDatas In AllList
                    If ReferenceFile.HostDrawing = dwgItem.FullPathStr And ReferenceFile.Type = tempItem.DisplayName Then
                        Dim tempRef As New XmlObjectData.Reference()
                        tempRef.type = ReferenceFile.Type
                        tempRef.status = ReferenceFile.status
                        tempRef.savedPath = ReferenceFile.SavedPath
                        tempRef.foundPath = ReferenceFile.FoundPath
                        tempRef.filename = ReferenceFile.FileName
                        tempRef.hostDrawing = ReferenceFile.HostDrawing
                        tempRef.hostVersion = ReferenceFile.HostVersion
                        tempRef.referenceName = ReferenceFile.ReferenceName
                        tempRefs.Add(tempRef)

                        If ReferenceFile.Type = tempItem.DisplayName And ReferenceFile.IsLoaded And Not ReferenceFile.status = FromZRX.LoadRes(276, "Not Found") Then
                            For Each tmp In tempList
                                If tmp.DisplayName = ReferenceFile.ReferenceName Then
                                    detailReference(tempList, tmp, tempRef)
                                End If
                            Next
                        End If
                    End If
                Next
                typeRef.type = tempItem.DisplayName
                typeRef.reference = tempRefs

                ' filename is assigned again for every group, always with the same path of
                ' dwgItem.
                drawing.filename = dwgItem.FullPathStr
                drawing.References.Add(typeRef)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Depth-first search of a WinForms tree for the first node whose ToolTipText equals the given
    ''' text. It returns Nothing when neither the node nor any descendant matches, because the
    ''' function then ends without a Return.
    ''' </summary>
    Private Function SearchNode(ByVal td As Forms.TreeNode, ByVal selectParentNum As String) As Forms.TreeNode
        If td.ToolTipText = selectParentNum Then
            Return td
        Else
            Dim tdNode As Forms.TreeNode = Nothing
            For Each node As Forms.TreeNode In td.Nodes
                tdNode = SearchNode(node, selectParentNum)
                If tdNode IsNot Nothing Then
                    Return tdNode
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Joins a folder and a file with a backslash unless the folder already ends in one. Examples:
    ''' (C:\a, b.dwg) and (C:\a\, b.dwg) both give C:\a\b.dwg, and an empty folder gives b.dwg
    ''' alone, since the -1 from LastIndexOf equals Length - 1. Most full paths that are stored or
    ''' compared in this class come from here.
    ''' </summary>
    Private Function getFullPath(path As String, name As String) As String
        If path.LastIndexOf("\") <> path.Length - 1 Then
            Return path + "\" + name
        Else
            Return path + name
        End If

    End Function

    ''' <summary>
    ''' Opens, to any depth, the drawings behind the xref rows of one host. Each row is marked
    ''' IsLoaded, and rows with an empty SavedPath are not followed. Recursion stops wherever
    ''' ProcessRefManager adds no rows, which includes any drawing already in AddedFiles, so a cycle
    ''' of references ends once each drawing in it has been read.
    ''' </summary>
    Public Sub nestedSub(SubXrefList As ObservableCollection(Of ObjectDatas), hostName As String)
        If SubXrefList.Count <> 0 Then
            'once per xref
            For Each Item As ObjectDatas In SubXrefList
                Item.IsLoaded = True

                Dim subfilePath As String = Item.SavedPath    'first time = "" means it's in the same folder as hostdrawing
                If Not subfilePath = "" Then
                    Dim fullpath As String = getFullPath(Item.SavedPath, Item.FileName) 'saved path 
                    ' The saved path is resolved against the host file's URI: a relative saved
                    ' path is taken from the host's folder, and an absolute one stays as it is. An
                    ' absolute result is turned back into a Windows path.
                    Dim p1 As Uri = New Uri(hostName) ' for example : "d:\\file2.dwg"
                    Dim relativeP As String = fullpath
                    Dim relativePUri As Uri = Nothing
                    ' create a relative path from a uri
                    If Uri.TryCreate(p1, relativeP, relativePUri) Then
                        If relativePUri.IsAbsoluteUri Then
                            relativeP = relativePUri.LocalPath.Replace("/", "\")
                        End If
                    End If
                    ' If no file exists at the saved location, the folder found when the host was
                    ' read is used instead; for a Not Found xref that folder is empty, and
                    ' getFullPath returns the bare file name.
                    If Not System.IO.File.Exists(relativeP) Then
                        relativeP = getFullPath(Item.FoundPath, Item.FileName)
                    End If

                    Dim subXrefList1 As New ObservableCollection(Of ObjectDatas)
                    ProcessRefManager(relativeP, subXrefList1)
                    If Not subXrefList1.Count = 0 Then
                        ' relativeP is passed on as the host, so the xrefs of that drawing resolve
                        ' relative to its own folder.
                        nestedSub(subXrefList1, relativeP)
                    End If


                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds the nodes that stand for DrawingName elsewhere in the tree: nodes whose text is the
    ''' file name without extension and whose FullPathStr equals the path, ignoring case. Xref nodes
    ''' match because getXref gives them the block name and the found path; drawing nodes carry a
    ''' path or a name with an extension, so they do not. An xref whose block name differs from its
    ''' file's base name is not matched.
    ''' </summary>
    Private Function connectTreeItems(DrawingName As String) As List(Of PropertyNodeItem)
        Dim tempList As New List(Of PropertyNodeItem)
        Dim partName As String = IO.Path.GetFileNameWithoutExtension(DrawingName)

        For Each PItem As PropertyNodeItem In treeViewItems
            If PItem.DisplayName = partName AndAlso PItem.FullPathStr.ToUpper() = DrawingName.ToUpper() Then
                tempList.Add(PItem)
            End If
        Next
        Return tempList
    End Function

    ''' <summary>
    ''' Reads one drawing and records its references. All new nodes and rows go into temporary lists
    ''' and are merged only after the transaction commits. A drawing that fails to open therefore
    ''' leaves treeViewItems, AllList, SubXrefList and AddedFiles unchanged; the IDs already taken
    ''' from nextNodeID are simply skipped.
    ''' </summary>
    Public Sub ProcessRefManager(DrawingName As String, ByRef SubXrefList As ObservableCollection(Of ObjectDatas))
        ' The upper-cased path is what is checked, so C:\A\X.dwg and c:\a\x.DWG count as the same
        ' drawing.
        If AddedFiles.Contains(DrawingName.ToUpper()) Then Return '"FileName"

        Dim tempItems As New ObservableCollection(Of PropertyNodeItem)   'tree nodes item list
        Dim tmpXrefDatas As New ObservableCollection(Of ObjectDatas)     'new xref data from current drawing
        Dim tempSubXrefList As New ObservableCollection(Of ObjectDatas) 'Subitem will use sublist

        ' The drawing node hangs under All Drawings, treeViewItems(0), and its text is the full
        ' path until ShowTreeView relabels it.
        Dim drawItem As New PropertyNodeItem()    'new drawing tree node item
        drawItem.DisplayName = DrawingName '"FileName"
        drawItem.ID = nextNodeID ' 2 + 1 + findex
        drawItem.Parent = treeViewItems(0)
        drawItem.FullPathStr = DrawingName
        tempItems.Add(drawItem)
        nextNodeID += 1

        ' The drawing is read into a separate Database object, which the Finally block disposes
        ' after both success and failure.
        Dim dest As New Database(False, True)

        Try
            dest.ReadDwgFile(DrawingName, IO.FileShare.Read, True, "")

            Dim trans As TransactionManager = dest.TransactionManager

            ' HostDrawing, the database's own file name, becomes the host of every row from this
            ' drawing, and HostVersion becomes its version label from TranVersion.
            Dim HostDrawing As String = dest.OriginalFileName
            Dim HostVersion As String = TranVersion(dest.OriginalFileVersion)
            Dim HostDwgVersion As DwgVersion = dest.OriginalFileVersion

            Using act As Transaction = trans.StartTransaction()

                Dim dbd As DBDictionary = act.GetObject(dest.NamedObjectsDictionaryId, OpenMode.ForRead, False)

                ' Images are listed only when the named object dictionary holds the image
                ' dictionary key. The Images node is also repeated under every xref node that
                ' points at this drawing, as found by connectTreeItems, so its contents show
                ' wherever the drawing is referenced.
                If dbd.Contains("ACAD_IMAGE_DICT") Then
                    Dim Image_Item As New PropertyNodeItem()
                    Image_Item.DisplayName = FromZRX.LoadRes(268, "Images")
                    Image_Item.ID = nextNodeID
                    Image_Item.Parent = drawItem
                    tempItems.Add(Image_Item)
                    nextNodeID += 1

                    'divergence
                    Dim xrefList As List(Of PropertyNodeItem) = connectTreeItems(DrawingName)
                    For Each Xref As PropertyNodeItem In xrefList
                        Dim divImageItem As New PropertyNodeItem()
                        divImageItem.DisplayName = FromZRX.LoadRes(268, "Images")
                        divImageItem.ID = nextNodeID
                        divImageItem.Parent = Xref
                        tempItems.Add(divImageItem)
                        nextNodeID += 1

                    Next

                    getImage(act, dbd, HostVersion, HostDrawing, tmpXrefDatas)
                End If

                ' Each layout can add one plot configuration row and one plot style row, but each
                ' of the two category nodes is created only once per drawing, guarded by these
                ' flags. Example: three layouts using the same .pc5 file give three rows and a
                ' single Plot Configurations node.
                Dim PConAdded As Boolean = False
                Dim PStyleAdded As Boolean = False
                Dim layoutsDic As DBDictionary = act.GetObject(dest.LayoutDictionaryId, OpenMode.ForRead)
                For Each de As DictionaryEntry In layoutsDic
                    Dim plotSet As Layout = act.GetObject(de.Value, OpenMode.ForRead)
                    Dim layoutName As String = plotSet.LayoutName
                    Dim configName As String = plotSet.PlotConfigurationName
                    Dim ext As String = IO.Path.GetExtension(configName)
                    ' Only configuration names with a .pc5 extension are treated as file
                    ' references; other names produce no row.
                    If ext.ToUpper() = ".PC5" Then  'Resolve PlotConfig
                        If PConAdded = False Then
                            'add PlotConfig parent
                            Dim PConItem As New PropertyNodeItem()
                            PConItem.DisplayName = FromZRX.LoadRes(269, "Plot Configurations")  'Plot Configurations
                            PConItem.ID = nextNodeID
                            PConItem.Parent = drawItem
                            tempItems.Add(PConItem)
                            nextNodeID += 1
                            PConAdded = True
                        End If
                        getPlotConfigStyle(configName, layoutName, dest, HostVersion, HostDrawing, tmpXrefDatas, "Con")
                    End If
                    'Plot Styles
                    Dim currentStyleSheet As String = plotSet.CurrentStyleSheet
                    ' A style sheet named None, or an empty one, means no style file; anything
                    ' else adds a row that carries the layout name.
                    If Not currentStyleSheet = "None" And Not currentStyleSheet = System.[String].Empty Then
                        If PStyleAdded = False Then
                            Dim PStyleItem As New PropertyNodeItem()
                            PStyleItem.DisplayName = FromZRX.LoadRes(270, "Plot Styles")    'Plot Styles
                            PStyleItem.ID = nextNodeID
                            PStyleItem.Parent = drawItem
                            tempItems.Add(PStyleItem)
                            nextNodeID += 1
                            PStyleAdded = True
                        End If

                        getPlotConfigStyle(currentStyleSheet, layoutName, dest, HostVersion, HostDrawing, tmpXrefDatas, "Set")

                    End If
                Next

                ' Fonts
                Dim TextStyleTable As TextStyleTable = act.GetObject(dest.TextStyleTableId, OpenMode.ForRead)
                ' A Fonts node is added whenever the style table opens, even one holding no
                ' styles, and it is repeated under each xref node pointing here. Shapes get their
                ' own node directly under the drawing, created on the first shape-file style.
                If Not TextStyleTable Is Nothing Then
                    Dim Font_Item As New PropertyNodeItem()
                    Font_Item.DisplayName = FromZRX.LoadRes(271, "Fonts")    'Fonts
                    Font_Item.ID = nextNodeID
                    Font_Item.Parent = drawItem
                    tempItems.Add(Font_Item)
                    nextNodeID += 1

                    'divergence -- Font to all sub tree Node
                    Dim xrefList As List(Of PropertyNodeItem) = connectTreeItems(DrawingName)
                    For Each Xref As PropertyNodeItem In xrefList
                        Dim divFontItem As New PropertyNodeItem()
                        divFontItem.DisplayName = FromZRX.LoadRes(271, "Fonts")    'Fonts
                        divFontItem.ID = nextNodeID
                        divFontItem.Parent = Xref
                        tempItems.Add(divFontItem)
                        nextNodeID += 1

                    Next

                    Dim shapeState As Boolean = True
                    ' Each style gives either a shape row or a font row, plus a second font row
                    ' when it names a big font file.
                    For Each objId As ObjectId In TextStyleTable
                        Dim textStyleR As TextStyleTableRecord = act.GetObject(objId, OpenMode.ForRead)
                        If textStyleR.IsShapeFile Then
                            ' Shapes belong to HostDrawing
                            If shapeState Then
                                'Fonts - Shapes
                                Dim shapeFont As New PropertyNodeItem()
                                shapeFont.DisplayName = FromZRX.LoadRes(272, "Shapes")    'Shapes
                                shapeFont.ID = nextNodeID
                                shapeFont.Parent = drawItem
                                tempItems.Add(shapeFont)
                                nextNodeID += 1
                                shapeState = False  'For add Shape once 
                            End If
                            getShape(HostVersion, HostDrawing, dest, textStyleR, tmpXrefDatas)

                        Else
                            ' Fonts belong to xref result(HostDrawing)
                            Dim FontFileName As String = textStyleR.FileName
                            getFont(FontFileName, HostVersion, dest, HostDrawing, textStyleR, tmpXrefDatas, False)

                            Dim bigFontFileName As String = textStyleR.BigFontFileName
                            If bigFontFileName.Length > 0 Then
                                getFont(bigFontFileName, HostVersion, dest, HostDrawing, textStyleR, tmpXrefDatas, True)
                            End If
                        End If
                    Next

                Else
                    Debug.WriteLine("TextStyleTable is Nothing")

                End If

                '-- Xrefs section                 
                Dim xrefGraph As XrefGraph = dest.GetHostDwgXrefGraph(True)
                ' NumNodes counts the host as well, so more than one node means at least one xref,
                ' and only then is an Xrefs node added, both here and under every xref node that
                ' points at this drawing.
                Dim NewPItem = New PropertyNodeItem()
                If xrefGraph.NumNodes > 1 Then
                    NewPItem.DisplayName = FromZRX.LoadRes(273, "Xrefs")    'Xrefs
                    NewPItem.ID = nextNodeID
                    NewPItem.Parent = drawItem
                    tempItems.Add(NewPItem)
                    nextNodeID += 1

                    'xrefs Divergence
                    'add xrefs for all drawing name item
                    Dim xreflist As List(Of PropertyNodeItem) = connectTreeItems(DrawingName)
                    For Each PXItem As PropertyNodeItem In xreflist
                        Dim sameNode = New PropertyNodeItem()
                        sameNode.DisplayName = FromZRX.LoadRes(273, "Xrefs") 'Xrefs 
                        sameNode.ID = nextNodeID
                        sameNode.Parent = PXItem
                        tempItems.Add(sameNode)
                        nextNodeID += 1
                    Next

                End If

                ' Nodes that have a database, the host included, and nested nodes are skipped, so
                ' only directly attached xrefs produce rows here; nested ones are reached when
                ' their own host is read through nestedSub.
                For i As Integer = 0 To xrefGraph.NumNodes - 1
                    ' Get XrefNode for each index from the entire graph of xrefs
                    Dim xrefNode As XrefGraphNode = xrefGraph.GetXrefNode(i)
                    ' we don't want to include the HostDrawing or Nested Xrefs
                    If xrefNode.Database Is Nothing AndAlso Not xrefNode.IsNested Then
                        ' PathName is the stored path of the xref and Name its block name; the
                        ' block name becomes both the node text and the ReferenceName.
                        Dim btr As BlockTableRecord = act.GetObject(xrefNode.BlockTableRecordId, OpenMode.ForRead)
                        'add type of external reference Node
                        Dim ReferenceName As String = btr.PathName   'Reference name
                        Dim DBname As String = btr.Name ' DBname
                        getXref(ReferenceName, dest, HostVersion, HostDrawing, tempSubXrefList, NewPItem, DBname, tempItems, tmpXrefDatas)
                    End If

                Next

                act.Commit()

            End Using

            ' The placeholder is dropped only when it is the sole node besides All Drawings, just
            ' before the pending nodes are appended.
            If treeViewItems.Count = 2 AndAlso treeViewItems(1).DisplayName = FromZRX.LoadRes(266, "No drawings added") Then
                treeViewItems.RemoveAt(1)
            End If
            'add tempItems to treeViewItems
            'add tempAllItems to AllList

            For Each itemT In tempItems
                treeViewItems.Add(itemT)
            Next

            For Each itemA In tmpXrefDatas
                AllList.Add(itemA)
            Next

            For Each itemS In tempSubXrefList
                SubXrefList.Add(itemS)
            Next
            ' Recorded only after a successful read, so a file that failed can be chosen again
            ' later.
            AddedFiles.Add(DrawingName.ToUpper()) '"FileName"

        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
            MsgBox(DrawingName & FromZRX.LoadRes(274, " is failed to open!") + vbNewLine + FromZRX.LoadRes(275, " It might be using."), , FromZRX.LoadRes(306, "Reference Manager"))
        Finally
            dest.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Records one row for a plot style sheet or plot configuration used by a layout. The flag Con
    ''' marks a configuration and Set a style sheet, and the layout name goes into ReferenceName.
    ''' SavedPath is left unset, and the status can only be Resolved or Not Found.
    ''' </summary>
    Private Sub getPlotConfigStyle(FileName As String, ReferenceName As String, NewDB As Database, HostVersion As String, HostDrawing As String, newDatas As ObservableCollection(Of ObjectDatas), flag As String)
        Dim status As String = ""
        Dim filePath As String = ""

        ' Get the current document and database
        Dim HostApp As HostApplicationServices = HostApplicationServices.Current
        Dim zcApp As ZALDELIX.ZcadApplication = EvnoTec.ZaldeLix.ApplicationServices.Application.ZcadApplication

        Dim findFileName As String = ""
        ' Style sheets, .ctb or .stb, are looked for in the style sheet folder from the
        ' application preferences, and .pc5 files in the configuration folder; any other extension
        ' leaves the search name empty.
        If IO.Path.GetExtension(FileName).ToUpper() = ".CTB" Or IO.Path.GetExtension(FileName).ToUpper() = ".STB" Then
            findFileName = getFullPath(zcApp.Preferences.Files.PrinterStyleSheetPath, FileName)   ' Printer Style path, Use full path name
        ElseIf IO.Path.GetExtension(FileName).ToUpper() = ".PC5" Then
            findFileName = zcApp.Preferences.Files.PrinterConfigPath + "\" + FileName  'Printer config path, Use full path name
        End If

        ' First searching file with absolute path from ACAD config.
        Try
            ' Two attempts: first the name in the preference folder, then the bare name. A runtime
            ' exception from FindFile leaves filePath empty, which the status step reads as not
            ' found.
            filePath = IO.Path.GetDirectoryName(HostApp.FindFile(findFileName, NewDB, FindFileHint.Default))
        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
        End Try

        ' Second searhing file with relative path from current drawing.
        If filePath = "" Then
            Try
                filePath = IO.Path.GetDirectoryName(HostApp.FindFile(FileName, NewDB, FindFileHint.Default))
            Catch ex As EvnoTec.ZaldeLix.Runtime.Exception

            End Try
        End If

        ' Third get the unres/Found in different location
        If filePath = "" Then
            status = FromZRX.LoadRes(276, "Not Found")
        Else
            status = FromZRX.LoadRes(277, "Resolved")
        End If

        Dim newData As New ObjectDatas()
        If flag = "Con" Then
            newData.Type = FromZRX.LoadRes(269, "Plot Configurations")
        ElseIf flag = "Set" Then
            newData.Type = FromZRX.LoadRes(270, "Plot Styles")
        End If
        newData.status = status
        newData.FileName = FileName
        newData.ReferenceName = ReferenceName
        newData.FoundPath = filePath
        newData.HostDrawing = HostDrawing
        newData.HostVersion = HostVersion
        newDatas.Add(newData)
    End Sub

    ''' <summary>
    ''' The stored file name is split into folder (SavedPath), file name, and name without extension
    ''' (ReferenceName), and the file is searched for once.
    ''' </summary>
    Private Sub getShape(HostVersion As String, HostDrawing As String, NewDB As Database, textStyleR As TextStyleTableRecord, newDatas As ObservableCollection(Of ObjectDatas))
        Dim FileName As String = textStyleR.FileName
        Dim onlyFileName As String = IO.Path.GetFileName(FileName)
        Dim savedPath As String = IO.Path.GetDirectoryName(FileName)
        Dim ReferenceName As String = IO.Path.GetFileNameWithoutExtension(onlyFileName)

        ' Get the current document and database
        Dim HostApp As HostApplicationServices = HostApplicationServices.Current
        Dim filePath As String = ""

        ' First searching file with absolute path from ACAD config.
        Try
            filePath = IO.Path.GetDirectoryName(HostApp.FindFile(FileName, NewDB, FindFileHint.Default))
        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
        End Try

        ' Third get the unres/Found in different location
        Dim status As String = ""
        ' Resolved requires the found folder plus the file name to equal the stored name, ignoring
        ' case. Example: stored C:\s\a.shx found in C:\S gives Resolved and found in D:\t gives
        ' Found in different location; a bare stored a.shx found anywhere also gives Found in
        ' different location.
        If filePath = "" Then
            status = FromZRX.LoadRes(276, "Not Found")
        ElseIf getFullPath(filePath, onlyFileName).ToUpper() = FileName.ToUpper() Then
            status = FromZRX.LoadRes(277, "Resolved")
        Else
            status = FromZRX.LoadRes(278, "Found in different location")
        End If

        Dim newData As New ObjectDatas()
        newData.Type = FromZRX.LoadRes(272, "Shapes")        'Shapes
        newData.status = status
        newData.FileName = onlyFileName
        newData.ReferenceName = ReferenceName
        newData.SavedPath = savedPath
        newData.FoundPath = filePath
        newData.HostDrawing = HostDrawing
        newData.HostVersion = HostVersion
        newDatas.Add(newData)
    End Sub

    ''' <summary>
    ''' Adds one font row for a text style, with the style name as ReferenceName. isBigFont records
    ''' which file field of the style the row came from, which applyAllChanges uses when writing the
    ''' path back.
    ''' </summary>
    Public Sub getFont(FullFileName As String, HostVersion As String, NewDB As Database, HostDrawing As String, textStyleR As TextStyleTableRecord, newDatas As ObservableCollection(Of ObjectDatas), isBigFont As Boolean)
        Dim path As String = ""
        Dim name As String = ""
        ' With no file name on the style, a big font adds no row, and a regular font takes the
        ' file that FontHelper finds for the typeface. If that is empty as well, the typeface name
        ' stands in as the file name and SavedPath stays empty.
        If FullFileName = "" Then
            If isBigFont = True Then Return
            FullFileName = FontHelper.getFontFileName(textStyleR.Font.TypeFace)
        End If
        If FullFileName = "" Then
            name = textStyleR.Font.TypeFace
        Else
            path = IO.Path.GetDirectoryName(FullFileName)
            name = IO.Path.GetFileName(FullFileName)
        End If

        Dim status As String = ""
        Dim filePath As String = ""
        Dim HostApp As HostApplicationServices = HostApplicationServices.Current
        ' First searching file with absolute path from ACAD config.
        Try
            ' The search order sets the status: found by the full name is Resolved; found by the
            ' bare name, or present in the FontHelper font folder, is Found in different location;
            ' otherwise Not Found.
            filePath = IO.Path.GetDirectoryName(HostApp.FindFile(FullFileName, NewDB, FindFileHint.FontFile))
            status = FromZRX.LoadRes(277, "Resolved")
        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
            ' Second searhing file with relative path from current drawing.
            Try
                filePath = IO.Path.GetDirectoryName(HostApp.FindFile(name, NewDB, FindFileHint.FontFile))
                status = FromZRX.LoadRes(278, "Found in different location")
            Catch ex_1 As EvnoTec.ZaldeLix.Runtime.Exception
                ' Third to check the font file dir.
                If IO.File.Exists(getFullPath(FontHelper.getFontDir(), name)) Then
                    filePath = FontHelper.getFontDir()
                    status = FromZRX.LoadRes(278, "Found in different location")
                End If
            End Try
        End Try

        If filePath = "" Then
            status = FromZRX.LoadRes(276, "Not Found")
        End If

        Dim ReferenceName = textStyleR.Name

        Dim newData As New ObjectDatas()
        newData.Type = FromZRX.LoadRes(271, "Fonts")    'Fonts
        newData.status = status
        newData.FileName = name
        newData.ReferenceName = ReferenceName
        newData.SavedPath = path
        newData.FoundPath = filePath
        newData.HostDrawing = HostDrawing
        newData.HostVersion = HostVersion
        newData.IsBigFont = isBigFont
        newDatas.Add(newData)
    End Sub

    ''' <summary>
    ''' Returns the ID of the first Xrefs node whose parent has ID pid and hands that node back
    ''' through PXnode. It returns 0, the Integer default, when there is none, and callers read 0 as
    ''' not found.
    ''' </summary>
    Private Function findPXidForXref(pid As Integer, items As ObservableCollection(Of PropertyNodeItem), ByRef PXnode As PropertyNodeItem) As Integer
        Dim theid As Integer
        For Each pitem As PropertyNodeItem In items
            If pitem.Parent.ID = pid AndAlso pitem.DisplayName = FromZRX.LoadRes(273, "Xrefs") Then    'Xrefs 
                theid = pitem.ID
                If theid = Nothing Then
                    Exit For
                End If
                PXnode = pitem
                Exit For
            End If
        Next
        Return theid
    End Function
    'Get All reference data, get tree view for xrefs
    Private Sub getXref(FullPathName As String, NewDB As Database, HostVersion As String, HostDrawing As String,
                        ByRef SubXrefList As ObservableCollection(Of ObjectDatas), ByRef Pnode As PropertyNodeItem, ReferenceName As String,
                        ByRef newItems As ObservableCollection(Of PropertyNodeItem), ByRef newDatas As ObservableCollection(Of ObjectDatas))
        ' Adds one xref: a row, a node under Pnode named after the block, copies of the referenced
        ' drawing's subtree when that drawing is already in the tree, and another copy of the xref
        ' node wherever else the host drawing is shown.
        Dim FileName As String = IO.Path.GetFileName(FullPathName)
        Dim savedPath As String = IO.Path.GetDirectoryName(FullPathName)
        Dim strType As String = FromZRX.LoadRes(273, "Xrefs") ' "Xrefs"
        'Find File Path
        Dim HostApp As HostApplicationServices = HostApplicationServices.Current
        Dim status As String = Nothing
        Dim newdata As New ObjectDatas()
        Dim filePath As String = ""
        ' First searching file with absolute path from ACAD config.
        Try
            ' Resolved when the file is found in the saved folder or when the saved path is
            ' relative; otherwise Found in different location. Example: saved D:\a\x.dwg found in
            ' D:\b gives Found in different location, while a saved x.dwg found anywhere gives
            ' Resolved. A runtime exception from FindFile gives Not Found with an empty filePath.
            filePath = IO.Path.GetDirectoryName(HostApp.FindFile(FullPathName, NewDB, FindFileHint.XRefDrawing))
            If savedPath.ToUpper() = filePath.ToUpper() OrElse Not IO.Path.IsPathRooted(FullPathName) Then
                status = FromZRX.LoadRes(277, "Resolved")
            Else
                status = FromZRX.LoadRes(278, "Found in different location")
            End If
        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
            status = FromZRX.LoadRes(276, "Not Found")
        End Try

        Dim newPitem = New PropertyNodeItem()
        newPitem.DisplayName = ReferenceName
        newPitem.ID = nextNodeID
        newPitem.Parent = Pnode
        ' FullPathStr is the found folder plus the file name, or the bare file name when nothing
        ' was found. It is the key for matching against AddedFiles and in connectTreeItems.
        newPitem.FullPathStr = getFullPath(filePath, FileName)
        newItems.Add(newPitem)
        nextNodeID += 1

        ' If that file is already an added drawing, its subtree is copied under the new node at
        ' once. theID stays -1 when no drawing node matches, and no node has parent ID -1, so
        ' nothing is copied in that case.
        If AddedFiles.Contains(newPitem.FullPathStr.ToUpper()) Then '"FullPathStr"
            newdata.IsLoaded = True
            Dim theID As Double = -1
            For Each pitem As PropertyNodeItem In treeViewItems
                If pitem.Parent.ID = 1 AndAlso pitem.FullPathStr.ToUpper() = newPitem.FullPathStr.ToUpper() Then   '"FullPathStr"
                    theID = pitem.ID
                    Exit For
                End If
            Next
            Dim tempTreeViewItems As New ObservableCollection(Of PropertyNodeItem)
            AddCopyNode(theID, newPitem, tempTreeViewItems)
            For Each eachPitems As PropertyNodeItem In tempTreeViewItems
                treeViewItems.Add(eachPitems)
            Next
        End If


        ' The host may itself appear as xref nodes elsewhere. For each of them its Xrefs child is
        ' looked up, first among the stored nodes and then among this drawing's pending nodes, and
        ' a copy of the new xref node is placed under it.
        Dim treeviewList As List(Of PropertyNodeItem) = connectTreeItems(HostDrawing)
        For i As Integer = 0 To treeviewList.Count - 1 Step 1
            Dim itemID As Integer = treeviewList(i).ID
            Dim Pitem As New PropertyNodeItem
            Dim PXid As Integer = findPXidForXref(itemID, treeViewItems, Pitem)
            If PXid = 0 Then
                PXid = findPXidForXref(itemID, newItems, Pitem)
            End If
            If PXid <> 0 Then
                Dim subPItem = New PropertyNodeItem()
                subPItem.DisplayName = ReferenceName
                subPItem.ID = nextNodeID
                subPItem.Parent = Pitem
                subPItem.FullPathStr = getFullPath(filePath, FileName)
                newItems.Add(subPItem)
                nextNodeID += 1
            End If
        Next

        newdata.Type = strType
        newdata.status = status
        newdata.FileName = FileName
        newdata.ReferenceName = ReferenceName
        newdata.SavedPath = savedPath
        newdata.FoundPath = filePath
        newdata.HostDrawing = HostDrawing
        newdata.HostVersion = HostVersion
        ' The same ObjectDatas object goes into SubXrefList, which nestedSub walks, and into
        ' newDatas, which becomes part of AllList, so the IsLoaded flag set by nestedSub also
        ' shows in AllList.
        SubXrefList.Add(newdata)

        newDatas.Add(newdata)
    End Sub

    'add CopyNode for all treeview, added node has no Children, only add treeViewItems.
    Private Sub AddCopyNode(existId As Double, pSubNode As PropertyNodeItem, ByRef tempTreeViewItems As ObservableCollection(Of PropertyNodeItem))
        ' Recursion follows the original child IDs, and the copies are not in treeViewItems yet,
        ' so it never walks into its own output. Every copy takes a fresh ID from nextNodeID.
        For Each tpitem As PropertyNodeItem In treeViewItems
            ' Example: drawing node 5 has children Fonts 6 and Xrefs 7, with xref node 8 under 7.
            ' Copying under node 20 with nextNodeID at 30 gives a Fonts copy 30 and an Xrefs copy
            ' 31 under 20, and an xref copy 32 under 31.
            If tpitem.Parent.ID = existId Then
                Dim newNode = New PropertyNodeItem()
                newNode.DisplayName = tpitem.DisplayName
                newNode.FullPathStr = tpitem.FullPathStr
                newNode.IsExpanded = False
                newNode.Parent = pSubNode
                newNode.ID = nextNodeID
                nextNodeID += 1
                tempTreeViewItems.Add(newNode)
                AddCopyNode(tpitem.ID, newNode, tempTreeViewItems)
            End If
        Next
    End Sub

    Public Sub getImage(ZcTran As Transaction, Dict As DBDictionary, HostVersion As String, HostDrawing As String, newDatas As ObservableCollection(Of ObjectDatas))

        ' Rows are made only for RasterImageDef entries of the image dictionary; ReferenceName is
        ' the file name without its extension.
        Dim imageDict As DBDictionary = ZcTran.GetObject(Dict.GetAt("ACAD_IMAGE_DICT"), OpenMode.ForRead)
        Dim strType As String = FromZRX.LoadRes(268, "Images")   ' "Images"
        For Each dictentry As DBDictionaryEntry In imageDict

            Dim poid As ObjectId = dictentry.Value
            Dim imagedef_data As DBObject = ZcTran.GetObject(poid, OpenMode.ForRead)

            If Not TypeOf imagedef_data Is RasterImageDef Then Continue For

            Dim imagedef As RasterImageDef = DirectCast(imagedef_data, RasterImageDef)
            'Reference Name
            Dim FullPathName As String = imagedef.SourceFileName
            Dim relativePath As String = imagedef.ActiveFileName
            Dim FileName As String = IO.Path.GetFileName(FullPathName)
            Dim savedPath As String = IO.Path.GetDirectoryName(FullPathName)
            Dim status As String = Nothing
            Dim filePath As String = ""
            ' A non-empty ActiveFileName gives the found folder: the saved folder or a relative
            ' saved path is Resolved, another folder is Found in different location, and a name
            ' with no folder under a rooted saved path is Error. Without one, the bare name is
            ' searched for with an empty Database; a hit is reported as Found in different
            ' location, but FoundPath stays empty.
            If relativePath <> "" Then '<reload was ever called>

                filePath = IO.Path.GetDirectoryName(relativePath) ' FoundPath
                If savedPath.ToUpper() = filePath.ToUpper() OrElse Not IO.Path.IsPathRooted(savedPath) Then
                    status = FromZRX.LoadRes(277, "Resolved")
                    '<if file not found >
                ElseIf filePath <> "" AndAlso savedPath.ToUpper() <> filePath.ToUpper() Then
                    status = FromZRX.LoadRes(278, "Found in different location")
                Else
                    status = FromZRX.LoadRes(279, "Error")
                End If
            Else
                Dim HostApp As HostApplicationServices = HostApplicationServices.Current
                Try
                    HostApp.FindFile(FileName, New Database(), FindFileHint.EmbeddedImageFile)
                    ' Second searhing file with relative path from current drawing.
                    status = FromZRX.LoadRes(278, "Found in different location")

                Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                    status = FromZRX.LoadRes(276, "Not Found")
                End Try
            End If

            Dim ReferenceName As String = IO.Path.GetFileNameWithoutExtension(FileName)    'get Reference name

            Dim newdata As New ObjectDatas()
            newdata.Type = strType
            newdata.status = status
            newdata.FileName = FileName
            newdata.ReferenceName = ReferenceName
            newdata.SavedPath = savedPath
            newdata.FoundPath = filePath
            newdata.HostDrawing = HostDrawing
            newdata.HostVersion = HostVersion
            newDatas.Add(newdata)

        Next
    End Sub


    ''' <summary>
    ''' Maps the drawing format version to a display label. The five listed versions get their own
    ''' label, and every other value, newer ones included, falls to the Case Else label.
    ''' </summary>
    Public Function TranVersion(ByVal flag As DwgVersion)
        Dim TempStr As String
        Select Case flag
            Case DwgVersion.AC1027
                TempStr = "AutoCAD 2013"
            Case DwgVersion.AC1024 '2010
                TempStr = "AutoCAD 2010"
            Case DwgVersion.AC1021 '2007
                TempStr = "AutoCAD 2007"
            Case DwgVersion.AC1018 '2004
                TempStr = "AutoCAD 2004"
            Case DwgVersion.AC1015 '2000
                TempStr = "AutoCAD 2000"
            Case Else
                TempStr = "Below AutoCAD 2000"
        End Select
        Return TempStr
    End Function

    ''' <summary>
    ''' Sorts a copy with the default comparer of ObjectDatas and leaves the source collection in
    ''' its order, so AllList itself is never reordered for display.
    ''' </summary>
    Private Function SortList(lst As ObservableCollection(Of ObjectDatas)) As ObservableCollection(Of ObjectDatas)
        Dim tempList As New List(Of ObjectDatas)(lst.ToList())
        tempList.Sort()
        Return New ObservableCollection(Of ObjectDatas)(tempList)
    End Function

    Private Sub tvProperties_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles tvProperties.SelectedItemChanged

        ' Fills the list view from AllList according to the view mode and the depth of the
        ' selected node, told apart by its parent's ID: 0 is the root, 1 a drawing or type node,
        ' and anything else a deeper node.
        Dim tempBlankList As New ObservableCollection(Of ObjectDatas)

        ' ForeachPropertyNode gives each displayed copy the Parent object from treeViewItems, so
        ' selectedPnode is that stored node, and the identity checks below depend on this; the
        ' root's parent is the dummy node with ID 0.
        If TypeOf e.NewValue Is PropertyNodeItem Then
            'Get a copy of the node in a local variable
            Dim selectedPnode As PropertyNodeItem = e.NewValue.Parent
            ' Now check the value of the property
            Dim selectedText As String = CType(e.NewValue, PropertyNodeItem).DisplayName  '"FileName"
            ' Reference view: a type node shows the rows of that Type, and a file node shows the
            ' rows with that FileName.
            If ViewFlag = False Then   'selectedNodeView
                If selectedPnode.ID = 0 Then
                    BlankListView.ItemsSource = SortList(AllList)      'ObservableCollection(Of ObjectDatas)
                ElseIf selectedPnode.ID = 1 Then
                    For Each sList As ObjectDatas In AllList            'ObservableCollection(Of ObjectDatas)
                        If sList.Type = e.NewValue.Displayname Then
                            tempBlankList.Add(sList)
                        End If
                    Next

                    BlankListView.ItemsSource = SortList(tempBlankList)

                Else
                    For Each sList As ObjectDatas In AllList
                        If sList.FileName = e.NewValue.Displayname Then
                            tempBlankList.Add(sList)
                        End If
                    Next

                    BlankListView.ItemsSource = SortList(tempBlankList)

                End If
            Else '//view drawings
                If selectedPnode.ID = 0 Then
                    BlankListView.ItemsSource = SortList(AllList)      'ObservableCollection(Of ObjectDatas)
                ElseIf selectedPnode.ID = 1 Then
                    ' A drawing node shows its own rows plus, through findList, the rows of every
                    ' xref drawing it leads to.
                    findList(e.NewValue.FullPathStr, tempBlankList)
                    BlankListView.ItemsSource = SortList(tempBlankList)
                Else
                    'other nodes, condidate display
                    Dim XrefFlag As Boolean = False ' Xrefs?
                    Dim tempData As ObjectDatas = Nothing
                    ' A node whose parent is an Xrefs node is an xref. Its row is the one whose
                    ' host is the drawing above that Xrefs node and whose ReferenceName equals the
                    ' selected text, ignoring case.
                    For Each ds As PropertyNodeItem In treeViewItems
                        If ds.ID = selectedPnode.ID AndAlso ds.DisplayName = FromZRX.LoadRes(273, "Xrefs") Then    'Xrefs
                            XrefFlag = True
                            For Each dss As PropertyNodeItem In treeViewItems
                                If dss Is ds.Parent Then
                                    Dim temp As Integer = 0
                                    For temp = 0 To AllList.Count - 1
                                        If AllList(temp).HostDrawing.ToUpper() = dss.FullPathStr.ToUpper() And AllList(temp).ReferenceName.ToUpper() = selectedText.ToUpper() Then
                                            tempData = AllList(temp)
                                            Exit For
                                        End If
                                    Next
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                    If Not tempData Is Nothing AndAlso Not tempData.FoundPath = "" Then
                        ' An unloaded xref whose resolved path has been added as a drawing since
                        ' its row was read is marked loaded without asking.
                        If tempData.IsLoaded = False AndAlso AddedFiles.Contains((getFullPath(tempData.FoundPath, tempData.FileName)).ToUpper()) Then '"FileName"
                            tempData.IsLoaded = True
                        End If

                        ' Otherwise the user can add it now: OK reads the drawing, optionally with
                        ' all its nested xrefs, marks the row loaded and rebuilds the tree, which
                        ' also replaces the current selection.
                        If tempData.IsLoaded = False Then
                            Dim amsg = FromZRX.LoadRes(280, "The xref you selected has not yet been added to the tree view.") + Chr(13) + Chr(10) + FromZRX.LoadRes(281, "Would you like to add this xref now?")
                            Dim result As Forms.DialogResult = Windows.MessageBox.Show(amsg, FromZRX.LoadRes(306, "Reference Manager"), Windows.MessageBoxButton.OKCancel)

                            If result = Forms.DialogResult.OK Then
                                Dim autoAdd As Boolean = False
                                Dim amsg2 = FromZRX.LoadRes(267, "Would you like to add all xrefs automatically regardless of nesting level?")
                                Dim result2 As Forms.DialogResult
                                result2 = Windows.MessageBox.Show(amsg2, FromZRX.LoadRes(306, "Reference Manager"), Windows.MessageBoxButton.YesNo)
                                If result2 = Forms.DialogResult.Yes Then
                                    autoAdd = True
                                End If
                                Dim tempstr As String = getFullPath(tempData.FoundPath, tempData.FileName)   'fullpath name
                                Dim temp As New ObservableCollection(Of ObjectDatas)
                                ProcessRefManager(tempstr, temp)
                                If autoAdd Then
                                    nestedSub(temp, tempstr)
                                End If
                                tempData.IsLoaded = True
                                ShowTreeView()


                            End If
                        End If

                    End If


                    ' A category node such as Fonts: when its parent has a path, the rows of that
                    ' drawing and its xrefs are narrowed to the type the node names; otherwise
                    ' findSubXrefList is used.
                    If XrefFlag = False Then
                        Dim pmeNode As PropertyNodeItem
                        For Each pmeNode In treeViewItems
                            If pmeNode Is selectedPnode Then
                                Dim tempFullPath As String = pmeNode.FullPathStr
                                If Not tempFullPath = "" Then
                                    Dim tempList As New ObservableCollection(Of ObjectDatas)
                                    findList(tempFullPath, tempList) '"FullPathStr"
                                    If tempList.Count = 0 Then
                                        Exit For
                                    Else
                                        For Each eachdatas As ObjectDatas In tempList
                                            If eachdatas.Type = selectedText Then   '"FileName"
                                                tempBlankList.Add(eachdatas)
                                            End If
                                        Next
                                    End If

                                Else
                                    findSubXrefList(selectedText, tempBlankList, selectedPnode)
                                End If
                                Exit For
                            End If
                        Next

                        BlankListView.ItemsSource = SortList(tempBlankList)
                        XrefFlag = False

                    Else        'xref node

                        ' An xref node shows everything that can be reached from its own found
                        ' path.
                        Dim tempFullPath As String = e.NewValue.FullPathStr
                        findList(tempFullPath, tempBlankList)
                        BlankListView.ItemsSource = SortList(tempBlankList)
                    End If


                End If
            End If

        End If

    End Sub

    'Find all sub-xref for current hostdrawing
    Private Sub findSubXrefList(selectText As String, ByRef TempList As ObservableCollection(Of ObjectDatas), Pnode As PropertyNodeItem)
        ' Drops the last character of the selected text, so Xrefs becomes Xref. It keeps the rows
        ' whose Type equals the result and whose HostDrawing equals the parent node's text,
        ' ignoring case. The inner loop only locates Pnode in treeViewItems, so rows are added
        ' only when Pnode is a stored node.
        Dim tempstr As String = Mid(selectText, 1, selectText.Length - 1)
        For i As Integer = 0 To AllList.Count - 1
            For Each itemp As PropertyNodeItem In treeViewItems
                If itemp Is Pnode Then
                    If AllList(i).HostDrawing.ToUpper() = itemp.DisplayName.ToUpper() And AllList(i).Type = tempstr Then ' "ReferenceName"
                        TempList.Add(AllList(i))
                    End If
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Collects the rows hosted by the given path, compared without case. For each xref row not
    ''' flagged IsCircle it follows the xref's found path recursively, so rows of nested drawings
    ''' are included. Rows can appear more than once when two xrefs lead to the same drawing.
    ''' </summary>
    Private Sub findList(selectText As String, ByRef TempList As ObservableCollection(Of ObjectDatas))
        Dim fullPath As String
        For Each tDatas As ObjectDatas In AllList
            If tDatas.HostDrawing.ToUpper() = selectText.ToUpper() Then  '"FullPathStr"
                TempList.Add(tDatas)
                If tDatas.Type = FromZRX.LoadRes(273, "Xrefs") And tDatas.IsCircle = False Then

                    fullPath = getFullPath(tDatas.FoundPath, tDatas.FileName) '"FileName" 
                    findList(fullPath, TempList)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' A click on the list clears the selection and disables the two path buttons; SelectionChanged
    ''' enables them again when a row is picked.
    ''' </summary>
    Private Sub BlankListView_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles BlankListView.MouseDown
        Dim mysender As ListView = CType(sender, ListView)
        mysender.SelectedIndex = -1
        Me.editPaths.IsEnabled = False
        Me.findAndreplace.IsEnabled = False
        mysender.Focus()
    End Sub

    Private Sub BlankListView_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles BlankListView.SelectionChanged
        Dim selectedIt As ObjectDatas = TryCast(Me.BlankListView.SelectedItem, ObjectDatas)

        If selectedIt IsNot Nothing Then
            Me.editPaths.IsEnabled = True
            Me.findAndreplace.IsEnabled = True
        End If
    End Sub

    Private Sub editPaths_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles editPaths.Click
        EditPathFunction()
    End Sub

    ''' <summary>
    ''' Looks for findPath ignoring case and, if it is found, replaces it in a lower-cased copy, so
    ''' the whole path comes back in lower case. Example: C:\Old\Ref with find old and replace New
    ''' becomes c:\new\ref. VB writes a property passed ByRef back after the call, so the caller's
    ''' SavedPath is updated.
    ''' </summary>
    Private Function findAndReplacePath(findPath As String, repPath As String, ByRef oldPath As String) As Boolean
        Dim ret As Boolean = False
        If oldPath.IndexOf(findPath, StringComparison.CurrentCultureIgnoreCase) <> -1 Then
            ret = True
            oldPath = oldPath.ToLower().Replace(findPath.ToLower(), repPath.ToLower())
        End If
        Return ret
    End Function
    Private Sub findAndreplace_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles findAndreplace.Click
        Dim editDlg As New findAndreplaceDlg()

        ' With exactly one row selected, its saved path is offered as the search text.
        If BlankListView.SelectedItems.Count = 1 Then
            'get current Data
            Dim tempData As ObjectDatas = CType(Me.BlankListView.SelectedItem, ObjectDatas)

            'edit save path to textbox
            editDlg.FindPath.Text = tempData.SavedPath
        End If

        Dim editCon As New findAndreplaceDlgCon()
        editDlg.Replace_Container = editCon
        editCon.ReplaceHost.Child = editDlg
        editCon.ShowInTaskbar = False
        If editCon.ShowDialog = Forms.DialogResult.OK Then
            'editor Here
            If applyChanges.IsEnabled = False Then
                applyChanges.IsEnabled = True
            End If

            Dim folderpathR As String = editDlg.RfolderPath
            Dim folderpathO As String = editDlg.OfolderPath 'find foldr path
            Dim T As Integer = 0
            Dim tempTotalList As New ObservableCollection(Of ObjectDatas)
            Dim dwg As New Database()

            ' Scope of the replace: the selected rows; every row in the list view when none is
            ' selected; or all of AllList when the list view is not yet bound to an ObjectDatas
            ' collection.
            If TypeOf BlankListView.ItemsSource Is ObservableCollection(Of ObjectDatas) Then
                If BlankListView.SelectedItems.Count > 0 Then
                    tempTotalList = New ObservableCollection(Of ObjectDatas)()
                    For Each SelItem As ObjectDatas In BlankListView.SelectedItems
                        tempTotalList.Add(SelItem)
                    Next
                Else
                    tempTotalList = TryCast(BlankListView.ItemsSource, ObservableCollection(Of ObjectDatas))
                End If
            Else
                tempTotalList = AllList
            End If
            For Each AllItem In tempTotalList
                If findAndReplacePath(folderpathO, folderpathR, AllItem.SavedPath) Then
                    T = T + 1
                    ' Each changed row gets a fresh status and CFlag, which findChanges collects
                    ' later; no drawing is written until Apply Changes.
                    AllItem.status = getStatus(AllItem)
                    AllItem.CFlag = True
                End If
            Next
            MsgBox(T.ToString + " " + FromZRX.LoadRes(363, "paths have been replaced"), , FromZRX.LoadRes(306, "Reference Manager"))
        End If

        editDlg = Nothing

    End Sub

    ''' <summary>
    ''' Collects the flagged rows and their hosts and writes them; the button is disabled afterwards
    ''' even when nothing was flagged.
    ''' </summary>
    Private Sub applyChanges_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles applyChanges.Click

        Dim tempFlagList As New ObservableCollection(Of ObjectDatas)
        Dim strList As New List(Of String)
        findChanges(tempFlagList, strList)
        If tempFlagList.Count = 0 Then
        Else
            applyAllChanges(tempFlagList, strList)
        End If
        Me.applyChanges.IsEnabled = False
    End Sub
    ''' <summary>
    ''' Plot configuration rows are left out even when flagged, so their edits are not written and
    ''' their CFlag stays set. strList gets each host once, in first-flagged order, using the exact,
    ''' case-sensitive comparison of inList.
    ''' </summary>
    Public Sub findChanges(ByRef tempFlagList As ObservableCollection(Of ObjectDatas), ByRef strList As List(Of String))
        For Each Alist As ObjectDatas In AllList
            If Alist.CFlag = True AndAlso Not Alist.Type = FromZRX.LoadRes(269, "Plot Configurations") Then
                tempFlagList.Add(Alist)  'Excepted PlotConfig
                If Not inList(Alist.HostDrawing, strList) Then
                    strList.Add(Alist.HostDrawing)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Opens each host drawing once, rewrites the paths of its flagged rows in one transaction,
    ''' commits, and saves over the same file. counterOut counts changed references across all
    ''' hosts, and a host counts toward counterHostDwg only when it raised counterOut.
    ''' </summary>
    Public Sub applyAllChanges(ByRef tempFlagList As ObservableCollection(Of ObjectDatas), ByRef strList As List(Of String))
        'window cursor set to busy
        Me.Cursor = System.Windows.Input.Cursors.Wait
        Dim counterHostDwg As Integer = 0
        Dim MsgStr As String
        Dim counterOut As Integer = 0

        For Each HostDrawing As String In strList 'hostDrawing
            Dim dwg As New Database(False, True)
            Try
                Dim counterTemp As Integer = counterOut
                dwg.ReadDwgFile(HostDrawing, IO.FileShare.ReadWrite, True, "")
                Dim trans As TransactionManager = dwg.TransactionManager
                Using act As Transaction = trans.StartTransaction()
                    For Each Sitem As ObjectDatas In tempFlagList  'alldatas
                        If Sitem.HostDrawing <> HostDrawing Then
                            Continue For
                        End If
                        ' Rows that were found take the new saved path as their found path and
                        ' become Resolved before the file is written; Not Found rows keep their
                        ' status.
                        If Not Sitem.status = FromZRX.LoadRes(276, "Not Found") Then
                            Sitem.FoundPath = Sitem.SavedPath
                            Sitem.status = FromZRX.LoadRes(277, "Resolved")
                        End If
                        Select Case Sitem.Type
                            ' Images: the first image definition whose source file name matches,
                            ' ignoring case, gets the new path as both its active and source name,
                            ' or the old found path as active name for a Not Found row, and is
                            ' then reloaded. A runtime exception from any single assignment is
                            ' ignored. The GoTo leaves the dictionary loop after that first match.
                            Case FromZRX.LoadRes(268, "Images") 'Images
                                Dim obj As DBDictionary = act.GetObject(dwg.NamedObjectsDictionaryId, OpenMode.ForRead, False)
                                Dim dSet As DBDictionary = act.GetObject(obj.GetAt("ACAD_IMAGE_DICT"), OpenMode.ForWrite)
                                For Each DE As DBDictionaryEntry In dSet
                                    Dim RasterImage As DBObject = act.GetObject(DE.Value, OpenMode.ForWrite)

                                    If TypeOf RasterImage Is RasterImageDef Then

                                        Dim vi As RasterImageDef = RasterImage
                                        If IO.Path.GetFileName(vi.SourceFileName).ToUpper() = Sitem.FileName.ToUpper() Then
                                            Try
                                                vi.ActiveFileName = getFullPath(Sitem.SavedPath, Sitem.FileName)
                                            Catch exy As EvnoTec.ZaldeLix.Runtime.Exception
                                            End Try

                                            Try

                                                vi.SourceFileName = getFullPath(Sitem.SavedPath, Sitem.FileName)
                                            Catch exy2 As EvnoTec.ZaldeLix.Runtime.Exception
                                            End Try
                                            If Sitem.status = FromZRX.LoadRes(276, "Not Found") Then
                                                Try
                                                    vi.ActiveFileName = getFullPath(Sitem.FoundPath, Sitem.FileName)
                                                Catch ex3 As EvnoTec.ZaldeLix.Runtime.Exception
                                                End Try
                                            End If

                                            vi.Load()
                                            counterOut = counterOut + 1
                                            GoTo SecondDoubleCycleNext
                                        End If
                                    Else
                                        Continue For

                                    End If
                                Next

                            Case FromZRX.LoadRes(273, "Xrefs") 'Xrefs
                                ' IsLoaded is refreshed from AddedFiles. Then the first external
                                ' reference block whose path ends in the same file name, compared
                                ' case-sensitively, gets the new path.
                                Sitem.IsLoaded = AddedFiles.Contains((getFullPath(Sitem.FoundPath, Sitem.FileName)).ToUpper())
                                Dim tbl As BlockTable = act.GetObject(dwg.BlockTableId, OpenMode.ForWrite)
                                For Each id As ObjectId In tbl
                                    Dim btr As BlockTableRecord = act.GetObject(id, OpenMode.ForWrite)
                                    If btr.IsFromExternalReference AndAlso IO.Path.GetFileName(btr.PathName) = Sitem.FileName Then  '"FileName"
                                        btr.PathName = getFullPath(Sitem.SavedPath, Sitem.FileName)  '"FileName"   'get full file name
                                        counterOut = counterOut + 1
                                        Exit For
                                    End If
                                Next
                            ' Fonts and shapes walk every text style. Big font rows match the
                            ' style name and the big font file; regular font rows match the style
                            ' name and the file name, or the typeface's file when the style has
                            ' none; shape rows match the file name and the shape flag. Unlike
                            ' images and xrefs, every matching style is changed.
                            Case Else 'Fonts Shapes
                                Dim tsr As TextStyleTable = act.GetObject(dwg.TextStyleTableId, OpenMode.ForWrite)
                                For Each tsrid As ObjectId In tsr
                                    Dim textst As TextStyleTableRecord = act.GetObject(tsrid, OpenMode.ForWrite)
                                    If Sitem.Type = FromZRX.LoadRes(271, "Fonts") Then  'Fonts
                                        If Sitem.IsBigFont Then 'Resolve BigFont
                                            If Not textst.BigFontFileName = "" AndAlso textst.Name = Sitem.ReferenceName AndAlso IO.Path.GetFileName(textst.BigFontFileName) = Sitem.FileName Then   '"ReferenceName"
                                                textst.BigFontFileName = getFullPath(Sitem.SavedPath, Sitem.FileName)  '"FileName"
                                                counterOut = counterOut + 1
                                            End If
                                        Else
                                            Dim tempFileName As String = textst.FileName
                                            If tempFileName.Length = 0 Then
                                                tempFileName = FontHelper.getFontFileName(textst.Font.TypeFace)
                                            End If
                                            If IO.Path.GetFileName(tempFileName) = Sitem.FileName And textst.Name = Sitem.ReferenceName Then '"ReferenceName"
                                                textst.FileName = getFullPath(Sitem.SavedPath, Sitem.FileName)  '"FileName"
                                                counterOut = counterOut + 1
                                            End If
                                        End If
                                    ElseIf Sitem.Type = FromZRX.LoadRes(272, "Shapes") AndAlso (IO.Path.GetFileName(textst.FileName) = Sitem.FileName And textst.IsShapeFile) Then   '"FileName"
                                        textst.FileName = getFullPath(Sitem.SavedPath, Sitem.FileName)  '"FileName"
                                        counterOut = counterOut + 1

                                    End If
                                Next

                        End Select
' Target of the image branch's jump after its first match; every row of this host, matched or not,
' has CFlag cleared here.
SecondDoubleCycleNext:
                        Sitem.CFlag = False
                    Next
                    act.Commit()
                End Using

                ' Saving to HostDrawing keeps the format version the file was read in.
                dwg.SaveAs(HostDrawing, dwg.OriginalFileVersion)

                If counterOut > counterTemp Then
                    counterHostDwg = counterHostDwg + 1
                End If
            Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                ' A runtime exception for one host shows a message and moves on to the next host;
                ' the normal cursor is shown while the message box is open.
                Me.Cursor = System.Windows.Input.Cursors.Arrow
                MsgBox(HostDrawing & FromZRX.LoadRes(282, " is failed to save!"), , FromZRX.LoadRes(306, "Reference Manager"))
                Me.Cursor = System.Windows.Input.Cursors.Wait
            Finally
                dwg.Dispose()
            End Try
        Next
        Me.Cursor = System.Windows.Input.Cursors.Arrow

        ' Summary of both counters, built from resource texts.
        MsgStr = counterHostDwg & FromZRX.LoadRes(283, " host drawings updated successfully.") & vbNewLine & counterOut & FromZRX.LoadRes(284, " reference updated successfully.")
        Windows.MessageBox.Show(MsgStr, FromZRX.LoadRes(306, "Reference Manager"), Windows.MessageBoxButton.OK)
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive membership test over the list.
    ''' </summary>
    Private Function inList(sList As String, strList As List(Of String)) As Boolean
        Dim tempbool = False
        For Each eachstr As String In strList
            If sList = eachstr Then
                tempbool = True
                Exit For
            End If
        Next
        Return tempbool
    End Function

    Private Sub BlankListView_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles BlankListView.MouseDoubleClick
        If Me.BlankListView.SelectedItems.Count > 0 Then
            EditPathFunction()
        End If
    End Sub

    ''' <summary>
    ''' Resolved when the found folder equals the saved folder, ignoring case. An empty found path
    ''' compares equal to Nothing in VB, so it goes to the search branch: Resolved when the file is
    ''' at the saved path, Found in different location when found elsewhere, else Not Found.
    ''' </summary>
    Private Function getStatus(Sitem As ObjectDatas) As String
        ' Example: SavedPath C:\A with FoundPath c:\a gives Resolved without any search.
        Dim ret As String = ""

        Dim dwg As New Database()
        Dim HostApp As HostApplicationServices = HostApplicationServices.Current
        Dim fileName As String  'SearchFileName
        If Not Sitem.FoundPath = Nothing AndAlso Sitem.SavedPath.ToUpper() = Sitem.FoundPath.ToUpper() Then
            ret = FromZRX.LoadRes(277, "Resolved")
        Else
            ' solve it through saved path
            Try
                fileName = getFullPath(Sitem.SavedPath, Sitem.FileName) '"FileName"
                ' Resolved requires FindFile, run with a new empty Database, to return the saved
                ' full path, ignoring case. Any other hit is Found in different location, and a
                ' runtime exception is Not Found.
                If fileName.ToUpper() = HostApp.FindFile(fileName, dwg, FindFileHint.Default).ToUpper() Then

                    ret = FromZRX.LoadRes(277, "Resolved")

                Else
                    ret = FromZRX.LoadRes(278, "Found in different location")
                End If

            Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                ret = FromZRX.LoadRes(276, "Not Found")
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Opens the edit-path dialog, prefilled when exactly one row is selected. On OK, every
    ''' selected row gets either its found path or the chosen folder as its saved path, a fresh
    ''' status and CFlag, and Apply Changes is enabled; drawings are untouched until it is pressed.
    ''' </summary>
    Private Sub EditPathFunction()
        Dim editDlg As New editPathsDlg()

        If BlankListView.SelectedItems.Count = 1 Then
            'get current Data
            Dim tempData As ObjectDatas = CType(Me.BlankListView.SelectedItem, ObjectDatas)

            'edit save path to textbox
            editDlg.TarPath.Text = tempData.SavedPath
        End If

        Dim editCon As New editPathsDlgCon()
        editDlg.Edit_Container = editCon
        editCon.EditHost.Child = editDlg
        editCon.ShowInTaskbar = False
        If editCon.ShowDialog = Forms.DialogResult.OK Then
            'editor Here
            If applyChanges.IsEnabled = False Then
                applyChanges.IsEnabled = True
            End If
            Dim folderpath As String = editDlg.folderPath
            Dim T As Integer
            For T = 0 To BlankListView.SelectedItems.Count - 1
                Dim sItem As ObjectDatas = BlankListView.SelectedItems(T)
                If editDlg.bAppFromFoundPath Then
                    sItem.SavedPath = sItem.FoundPath
                Else
                    sItem.SavedPath = folderpath
                End If
                sItem.status = getStatus(sItem)
                sItem.CFlag = True
            Next
        End If
        editDlg = Nothing
    End Sub

    'F1 
    Private Sub UserControl_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' F1 opens the help topic for this window.
        If e.Key = Key.F1 Then
            FromZRX.zcedHelp("zaldelix.chm", "REFMANAGER", 0)
        End If
    End Sub

    'The fist menu item 
    Private Sub ExpandBranch_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' selectedTreeViewItem is set by the right-button-down handler, which runs before a
        ' context menu opens on a node.
        If selectedTreeViewItem.IsExpanded = False Then
            selectedTreeViewItem.IsExpanded = True
        End If
    End Sub
    'The second menu item
    Private Sub CollapseBranch_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If selectedTreeViewItem.IsExpanded = True Then
            selectedTreeViewItem.IsExpanded = False
        End If
    End Sub

    'The third menu item

    Private Sub ExpandAll_Click(sender As Object, e As RoutedEventArgs)
        ' Expands each top-level item and then, through ExpandAll, its descendants.
        For Each _item As Object In tvProperties.Items
            ' Get the TreeViewItem associated with the current item
            Dim treeItem As TreeViewItem = TryCast(tvProperties.ItemContainerGenerator.ContainerFromItem(_item), TreeViewItem)
            If (treeItem IsNot Nothing) Then
                ExpandAll(treeItem, True)
            End If
            treeItem.IsExpanded = True
        Next
    End Sub

    ''' <summary>
    ''' When expanding, a child is made reachable by expanding its parent and calling UpdateLayout,
    ''' because inside a collapsed item no child container exists yet and ContainerFromItem would
    ''' return Nothing. When collapsing, it recurses first and collapses on the way back, deepest
    ''' items first.
    ''' </summary>
    Private Sub ExpandAll(ByVal item As ItemsControl, ByVal [expand] As Boolean)
        For Each _childItem As Object In item.Items
            ' _childItem.IsExpanded is read late-bound from the data item, not from its container.
            If ([expand] And (_childItem IsNot Nothing) And (Not _childItem.IsExpanded)) Then
                Dim parentTreeViewItem = TryCast(item, TreeViewItem)
                parentTreeViewItem.SetValue(TreeViewItem.IsExpandedProperty, True)
                parentTreeViewItem.UpdateLayout()
            End If

            ' Get the TreeViewItem associated with the _childItem.  
            Dim treeItem As ItemsControl = TryCast(item.ItemContainerGenerator.ContainerFromItem(_childItem), ItemsControl)
            If (treeItem IsNot Nothing) Then

                ' Expand all the way down.
                ExpandAll(treeItem, [expand])

                If Not expand Then
                    '  mark the item as collapsed. 
                    Dim tvi As TreeViewItem = CType(treeItem, TreeViewItem)
                    tvi.IsExpanded = [expand]
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Collapses the whole tree: descendants first through ExpandAll with False, then each
    ''' top-level item.
    ''' </summary>
    Private Sub CollapseAll_Click(sender As Object, e As RoutedEventArgs)
        Dim _item As Object
        For Each _item In tvProperties.Items
            ' Get the TreeViewItem associated with the current item
            Dim treeItem As TreeViewItem = TryCast(tvProperties.ItemContainerGenerator.ContainerFromItem(_item), TreeViewItem)
            If (treeItem IsNot Nothing) Then
                ExpandAll(treeItem, False)
            End If
            treeItem.IsExpanded = False
        Next
    End Sub


    ''' <summary>
    ''' Finds the TreeViewItem under the pointer and focuses it. A focused TreeViewItem becomes
    ''' selected, so SelectedItemChanged runs and tvProperties.SelectedItem is the clicked node when
    ''' a menu handler reads it. Marking the event handled stops further handling of the press.
    ''' </summary>
    Private Sub tvProperties_PreviewMouseRightButtonDown(sender As Object, e As RoutedEventArgs)
        selectedTreeViewItem = TryCast(VisualUpwardSearch(Of TreeViewItem)(TryCast(e.OriginalSource, DependencyObject)), TreeViewItem)
        If selectedTreeViewItem IsNot Nothing Then
            selectedTreeViewItem.Focus()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Walks up the visual tree to the first element of exactly type T, not a subclass, and returns
    ''' Nothing when it reaches the top without finding one.
    ''' </summary>
    Private Shared Function VisualUpwardSearch(Of T)(source As DependencyObject) As DependencyObject
        While source IsNot Nothing AndAlso source.[GetType]() IsNot GetType(T)
            source = System.Windows.Media.VisualTreeHelper.GetParent(source)
        End While

        Return source
    End Function

    ''' <summary>
    ''' Setting ViewFlag through the property updates the menu checks; the tree is then rebuilt in
    ''' reference view.
    ''' </summary>
    Private Sub ViewReferences_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ViewFlag = False
        ShowTreeView()
    End Sub

    Private Sub ViewDrawings_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ViewFlag = True
        ShowTreeView()
    End Sub


    ''' <summary>
    ''' Toggles between full path and file name labels; the menu item is enabled only in drawing
    ''' view.
    ''' </summary>
    Private Sub showFPITree_Click(sender As Object, e As RoutedEventArgs)
        ShowFlag = Not ShowFlag
        ShowTreeView()
    End Sub

    ''' <summary>
    ''' The tree nodes are removed by the display text of the selected node, its rows and its
    ''' AddedFiles entry by its full path, the host name used in AllList.
    ''' </summary>
    Private Sub RemoveDrawing_Click(sender As Object, e As RoutedEventArgs)
        ' tvProperties.SelectedItem is read late-bound; it is the node picked by the right-click,
        ' and its FullPathStr is the drawing's path.
        Dim tDisplayname As String = tvProperties.SelectedItem.displayname
        Dim tFullPath As String = tvProperties.SelectedItem.FullPathStr
        RemoveItemsFromAllList(tFullPath)

        Dim tempDelList As New List(Of PropertyNodeItem)
        'remove treeviewitms
        For Each Titem As PropertyNodeItem In treeViewItems
            ' Nodes whose text equals the drawing node's are removed with their children. Nodes
            ' named after the file's base name, the xref nodes pointing at it, stay but lose their
            ' copied children, and rows with that ReferenceName are marked not loaded. Removals
            ' are collected first because treeViewItems cannot change while it is being
            ' enumerated.
            If Titem.DisplayName = tDisplayname Then
                tempDelList.Add(Titem)
                RemoveTreeNodeList(Titem, tempDelList)
            ElseIf Titem.DisplayName = IO.Path.GetFileNameWithoutExtension(tDisplayname) Then
                RemoveTreeNodeList(Titem, tempDelList)
                For Each listItem As ObjectDatas In AllList
                    If listItem.ReferenceName = Titem.DisplayName Then
                        listItem.IsLoaded = False
                    End If
                Next
            End If
        Next

        For Each tempitem As PropertyNodeItem In tempDelList
            treeViewItems.Remove(tempitem)
        Next

        ' Only the first matching entry is removed. Exit For is required because the collection
        ' has just changed and its enumeration cannot continue.
        For Each astr In AddedFiles
            If astr.ToUpper() = IO.Path.GetFileName(tDisplayname).ToUpper() Or astr.ToUpper() = tFullPath.ToUpper() Then
                AddedFiles.Remove(astr)
                Exit For
            End If
        Next

        ShowTreeView()
    End Sub
    ''' <summary>
    ''' Collects the direct children of selectedNode, matched by identity, and descends only into
    ''' children named Xrefs. Xref nodes under it are therefore collected, but the nodes copied
    ''' beneath those xref nodes are not.
    ''' </summary>
    Private Sub RemoveTreeNodeList(selectedNode As PropertyNodeItem, ByRef removeList As List(Of PropertyNodeItem))
        For Each itemP As PropertyNodeItem In treeViewItems
            If itemP.Parent Is selectedNode Then
                removeList.Add(itemP)
                If itemP.DisplayName = FromZRX.LoadRes(273, "Xrefs") Then '"Xrefs"
                    RemoveTreeNodeList(itemP, removeList)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Indexes are gathered in ascending order, and each removal shifts later items down by one,
    ''' hence the - i. Example: matches at 2, 5 and 6 are removed with RemoveAt(2), RemoveAt(4) and
    ''' RemoveAt(4).
    ''' </summary>
    Private Sub RemoveItemsFromAllList(selectText As String)
        Dim i As Integer
        Dim tempList As New List(Of Integer)
        For i = 0 To AllList.Count - 1 Step 1
            If AllList(i).HostDrawing.ToUpper() = selectText.ToUpper() Then
                tempList.Add(i)
            End If
        Next
        For i = 0 To tempList.Count - 1 Step 1
            AllList.RemoveAt(tempList.Item(i) - i)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the three collections instead of clearing them and resets nextNodeID to 1, so
    ''' InitTreeView again gives All Drawings the ID 1 that the Parent.ID checks expect.
    ''' </summary>
    Private Sub RemoveAllDrawings_Click(sender As Object, e As RoutedEventArgs)
        treeViewItems = New ObservableCollection(Of PropertyNodeItem)()
        AddedFiles = New ObservableCollection(Of String)()
        AllList = New ObservableCollection(Of ObjectDatas)()
        nextNodeID = 1
        Me.ExpReport.IsEnabled = False
        Me.editPaths.IsEnabled = False
        Me.findAndreplace.IsEnabled = False
        Me.applyChanges.IsEnabled = False
        InitTreeView()
        ShowTreeView()
    End Sub

    Private Sub Properties_Click(sender As Object, e As RoutedEventArgs)
        ' Opens the shell properties dialog for the selected drawing file through ShellExecuteEx
        ' with the properties verb.
        Dim lpExecInfo As SHELLEXECUTEINFO = New SHELLEXECUTEINFO()

        ' cbSize must hold the marshalled size of the structure, or the shell call does not accept
        ' it.
        lpExecInfo.cbSize = Marshal.SizeOf(lpExecInfo)
        lpExecInfo.lpVerb = "properties"
        lpExecInfo.lpFile = tvProperties.SelectedItem.FullPathStr
        lpExecInfo.nShow = SW_SHOW

        ' The three mask constants declared below are combined bitwise.
        lpExecInfo.fMask = SEE_MASK_INVOKEIDLIST Or SEE_MASK_NOCLOSEPROCESS Or SEE_MASK_FLAG_NO_UI  '1100

        ShellExecuteEx(lpExecInfo)

    End Sub

#Region "External declarations"
    ' General structure to describe 
    ' execution parameters
    Public Structure SHELLEXECUTEINFO
        ' no default values please
        Public cbSize As Integer
        ''' <summary>
        ''' The fields follow the native structure layout in order, because the structure is passed
        ''' by reference to ShellExecuteEx; with Declare Auto, the string fields are marshalled in
        ''' the platform's character set.
        ''' </summary>
        Public fMask As Integer
        Public hwnd As IntPtr
        <MarshalAs(UnmanagedType.LPTStr)> Public lpVerb As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpFile As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpParameters As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpDirectory As String
        Public nShow As Integer
        Public hInstApp As IntPtr
        Public lpIDList As IntPtr
        <MarshalAs(UnmanagedType.LPTStr)> Public lpClass As String
        Public hkeyClass As IntPtr
        Public dwHotKey As Integer
        Public hIcon As IntPtr
        Public hProcess As IntPtr
    End Structure

    ' Possible flags for the ShowWindow function
    Public Const SW_SHOW As Short = 5

    ' Possible flags for the SHELLEXECUTEINFO struct
    Public Const SEE_MASK_NOCLOSEPROCESS As Short = &H40
    Public Const SEE_MASK_INVOKEIDLIST As Short = 12
    Public Const SEE_MASK_FLAG_NO_UI As Short = &H400

    ' Function reference - use this to invoke the actual call
    Public Declare Auto Function ShellExecuteEx Lib "Shell32" (ByRef lpExecInfo As SHELLEXECUTEINFO) As Boolean

#End Region


End Class
End Namespace
