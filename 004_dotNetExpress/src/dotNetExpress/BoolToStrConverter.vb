Imports System.Windows.Data

Namespace dotNetExpress
    ''' <summary>
    ''' Shows a Boolean as "Yes" or "No" and reads those words back.
    ''' </summary>
    Public Class BoolToStrConverter
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            ' Nothing converts to False and so shows as "No".
            Return If(CType(value, Boolean), "Yes", "No")
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Only "Yes", in any letter case, reads back as True; "No", empty text or any other
            ' word gives False.
            Return String.Equals(CStr(value), "Yes", StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
End Namespace
