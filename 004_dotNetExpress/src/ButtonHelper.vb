''' <summary>
''' Empty class with no members, fields or behavior of its own.
''' </summary>
Public Class ButtonHelper
End Class
