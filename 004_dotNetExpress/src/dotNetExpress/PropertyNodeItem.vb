Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace dotNetExpress
    ''' <summary>
    ''' One node of the Reference Manager's tree: a drawing, a reference category or a reference.
    ''' </summary>
    Public Class PropertyNodeItem
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Raised by DisplayName and IsExpanded only; the other properties change without notice to
        ''' bound views.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private m_DisplayName As String = ""
        Private m_IsExpanded As Boolean

        Public Property DisplayName() As String
            Get
                Return m_DisplayName
            End Get
            Set(ByVal value As String)
                m_DisplayName = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DisplayName"))
            End Set
        End Property

        Public Property IsExpanded() As Boolean
            Get
                Return m_IsExpanded
            End Get
            Set(ByVal value As Boolean)
                ' Raising the event lets code open or close a node in a bound tree just by setting
                ' this property.
                m_IsExpanded = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsExpanded"))
            End Set
        End Property

        Public Property ID As Integer
        ''' <summary>
        ''' This class does not link Parent and Children: adding a node to Children leaves its
        ''' Parent as it was, so whoever builds the tree sets both.
        ''' </summary>
        Public Property Parent As PropertyNodeItem
        ''' <summary>The drawing file the node stands for, "" for the others.</summary>
        Public Property FullPathStr As String = ""
        ''' <summary>
        ''' An ObservableCollection, so a bound tree shows nodes added or removed after binding.
        ''' </summary>
        Public Property Children As New ObservableCollection(Of PropertyNodeItem)()
    End Class
End Namespace
