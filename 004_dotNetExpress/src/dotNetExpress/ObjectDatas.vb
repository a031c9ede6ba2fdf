Imports System.ComponentModel

Namespace dotNetExpress
    ''' <summary>
    ''' One row of the Reference Manager's list: a reference of a host drawing and where it is.
    ''' Rows sort by host drawing, type, then file name.
    ''' </summary>
    Public Class ObjectDatas
        Implements IComparable(Of ObjectDatas), INotifyPropertyChanged

        ''' <summary>
        ''' Raised by every property setter below, but not by the four Boolean flags, which change
        ''' without notice to bound views.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The text fields start as "" rather than Nothing, so bound cells show blank and CompareTo
        ''' meets real strings unless a caller stores Nothing.
        ''' </summary>
        Private m_Type As String = ""
        Private m_status As String = ""
        Private m_FileName As String = ""
        Private m_ReferenceName As String = ""
        Private m_SavedPath As String = ""
        Private m_FoundPath As String = ""
        Private m_HostDrawing As String = ""
        Private m_HostVersion As String = ""

        ''' <summary>
        ''' The name passed must match the property's name exactly, letter case included (as with
        ''' status), or a binding to that property won't refresh.
        ''' </summary>
        Private Sub Changed(ByVal name As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub

        Public Property Type() As String
            Get
                Return m_Type
            End Get
            Set(ByVal value As String)
                m_Type = value
                ' The event is raised even when the new value equals the old one.
                Changed("Type")
            End Set
        End Property

        Public Property status() As String
            Get
                Return m_status
            End Get
            Set(ByVal value As String)
                m_status = value
                Changed("status")
            End Set
        End Property

        Public Property FileName() As String
            Get
                Return m_FileName
            End Get
            Set(ByVal value As String)
                m_FileName = value
                Changed("FileName")
            End Set
        End Property

        Public Property ReferenceName() As String
            Get
                Return m_ReferenceName
            End Get
            Set(ByVal value As String)
                m_ReferenceName = value
                Changed("ReferenceName")
            End Set
        End Property

        Public Property SavedPath() As String
            Get
                Return m_SavedPath
            End Get
            Set(ByVal value As String)
                m_SavedPath = value
                Changed("SavedPath")
            End Set
        End Property

        Public Property FoundPath() As String
            Get
                Return m_FoundPath
            End Get
            Set(ByVal value As String)
                m_FoundPath = value
                Changed("FoundPath")
            End Set
        End Property

        Public Property HostDrawing() As String
            Get
                Return m_HostDrawing
            End Get
            Set(ByVal value As String)
                m_HostDrawing = value
                Changed("HostDrawing")
            End Set
        End Property

        Public Property HostVersion() As String
            Get
                Return m_HostVersion
            End Get
            Set(ByVal value As String)
                m_HostVersion = value
                Changed("HostVersion")
            End Set
        End Property

        ''' <summary>The referenced drawing has been read into the tree.</summary>
        Public Property IsLoaded As Boolean
        ''' <summary>The reference leads back to a drawing above it.</summary>
        Public Property IsCircle As Boolean
        ''' <summary>The row is a style's big font, not its main font.</summary>
        Public Property IsBigFont As Boolean
        ''' <summary>The saved path was changed and awaits Apply Changes.</summary>
        Public Property CFlag As Boolean

        ''' <summary>
        ''' other must not be Nothing. Only host drawing, type and file name count, each ignoring
        ''' case, so two rows that differ only in status or paths compare as equal.
        ''' </summary>
        Public Function CompareTo(ByVal other As ObjectDatas) As Integer Implements IComparable(Of ObjectDatas).CompareTo
            Dim c As Integer = String.Compare(HostDrawing, other.HostDrawing, StringComparison.OrdinalIgnoreCase)
            ' Example: host "a.dwg" with type "Xrefs" against host "A.DWG" with type "Fonts": the
            ' hosts tie, "Fonts" sorts before "Xrefs", so the font row comes first.
            If c = 0 Then c = String.Compare(Type, other.Type, StringComparison.OrdinalIgnoreCase)
            If c = 0 Then c = String.Compare(FileName, other.FileName, StringComparison.OrdinalIgnoreCase)
            ' The result is String.Compare's own value, so only its sign is meaningful, not a
            ' fixed -1 or 1.
            Return c
        End Function
    End Class
End Namespace
