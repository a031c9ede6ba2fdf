' XmlHelper writes any object to a file with XmlSerializer, as indented XML in a chosen encoding.
' The classes below form the object model it writes. A Report holds a Drawings list, each Drawing
' has a filename attribute and References groups, and each group holds Reference entries whose
' data is written as string attributes. Constructors create the list properties, so callers can
' add items straight after New without a null check.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Namespace XmlObjectData

Public Class XmlHelper
    ''' <summary>
    ''' The file is opened by the caller first. So a null object or encoding throws here only after
    ''' the file has already been created or truncated.
    ''' </summary>
    Private Overloads Shared Sub XmlSerializeInternal(ByVal stream As Stream, ByVal o As Object, ByVal encoding As Encoding)
        If o Is Nothing Then
            Throw New ArgumentNullException("o")
        End If
        If encoding Is Nothing Then
            Throw New ArgumentNullException("encoding")
        End If
        ' The serializer is built from the runtime type, so element names and members come from
        ' the object actually passed in.
        Dim ser As New XmlSerializer(o.GetType())
        Dim settings As New XmlWriterSettings()
        ' The output is indented with four spaces, with CRLF line breaks, and uses the given
        ' encoding.
        settings.Indent = True
        settings.NewLineChars = ControlChars.CrLf
        settings.Encoding = encoding
        settings.IndentChars = "    "
        Using writer As XmlWriter = XmlWriter.Create(stream, settings)
            ser.Serialize(writer, o)
            writer.Close()
        End Using
    End Sub
    ''' <summary>
    ''' This is an instance method, so it needs an XmlHelper object. FileMode.Create overwrites an
    ''' existing file. A Nothing or empty path throws ArgumentNullException.
    ''' </summary>
    Public Overloads Sub XmlSerializeToFile(ByVal o As Object, ByVal path As String, ByVal encoding As Encoding)
        If String.IsNullOrEmpty(path) Then
            Throw New ArgumentNullException("path")
        End If
        Using fs As New FileStream(path, FileMode.Create, FileAccess.Write)
            XmlSerializeInternal(fs, o, encoding)
        End Using
    End Sub

End Class


    Public Class Report

        Private m_Drawings As Drawings

        Public Sub New()
            Me.Drawings = New Drawings()
        End Sub
        Public Property Drawings() As Drawings
            Get
                Return m_Drawings
            End Get
            Set(ByVal value As Drawings)
                m_Drawings = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' As a List(Of Drawing), it is written as one Drawing element per item.
    ''' </summary>
    Public Class Drawings
        Inherits List(Of Drawing)

    End Class

    Public Class Drawing

        Private m_References As List(Of References)

        Public Sub New()
            Me.References = New List(Of References)()
        End Sub

        Private m_filename As String = ""

        <XmlAttribute("filename")> _
        Public Property filename() As String
            Get
                Return m_filename
            End Get
            Set(ByVal value As String)
                m_filename = value
            End Set
        End Property


        ''' <summary>
        ''' With XmlElement on a list, each item is written as a repeated References element
        ''' directly inside Drawing, with no wrapper element.
        ''' </summary>
        <XmlElement()> _
        Public Property References() As List(Of References)
            Get
                Return m_References
            End Get
            Set(ByVal value As List(Of References))
                m_References = value
            End Set
        End Property
 
    End Class
    Public Class References
        Private m_Reference As List(Of Reference)

        Public Sub New()
            Me.reference = New List(Of Reference)()
        End Sub

        Private m_type As String = ""

        <XmlAttribute("type")> _
        Public Property type() As String
            Get
                Return m_type
            End Get
            Set(ByVal value As String)
                m_type = value
            End Set
        End Property

        ''' <summary>
        ''' Each item is likewise written as a repeated reference element directly inside
        ''' References.
        ''' </summary>
        <XmlElement()> _
        Public Property reference() As List(Of Reference)
            Get
                Return m_Reference
            End Get
            Set(ByVal value As List(Of Reference))
                m_Reference = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Because it inherits from Drawing, each Reference also carries a filename attribute and its
    ''' own References list.
    ''' </summary>
    Public Class Reference
        Inherits Drawing

        ''' <summary>
        ''' All fields default to empty strings, so every attribute is written, as an empty value
        ''' when it was never set.
        ''' </summary>
        Private s_Type As String = ""
        Private s_status As String = ""
        Private s_ReferenceName As String = ""
        Private s_SavedPath As String = ""
        Private s_FoundPath As String = ""
        Private s_HostDrawing As String = ""
        Private s_HostVersion As String = ""

        <XmlAttribute("type")> _
        Public Property type() As String
            Get
                Return s_Type
            End Get
            Set(ByVal Value As String)
                s_Type = Value
            End Set

        End Property

        <XmlAttribute("status")> _
        Public Property status() As String
            Get
                Return s_status
            End Get
            Set(ByVal Value As String)
                s_status = Value
            End Set

        End Property
        <XmlAttribute("referenceName")> _
        Public Property referenceName() As String
            Get
                Return s_ReferenceName
            End Get
            Set(ByVal Value As String)
                s_ReferenceName = Value
            End Set

        End Property

        <XmlAttribute("savedPath")> _
        Public Property savedPath() As String
            Get
                Return s_SavedPath
            End Get
            Set(ByVal Value As String)
                s_SavedPath = Value
            End Set

        End Property

        <XmlAttribute("foundPath")> _
        Public Property foundPath() As String
            Get
                Return s_FoundPath
            End Get
            Set(ByVal Value As String)
                s_FoundPath = Value
            End Set

        End Property

        <XmlAttribute("hostDrawing")> _
        Public Property hostDrawing() As String
            Get
                Return s_HostDrawing
            End Get
            Set(ByVal Value As String)
                s_HostDrawing = Value
            End Set

        End Property

        <XmlAttribute("hostVersion")> _
        Public Property hostVersion() As String
            Get
                Return s_HostVersion
            End Get
            Set(ByVal Value As String)
                s_HostVersion = Value
            End Set

        End Property

    End Class
End Namespace
