' WPF binding converter that returns the Boolean negation of the value, both in Convert and in
' ConvertBack.
Imports System.Windows.Data

Namespace dotNetExpress
Public Class Ture2FalseConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Nothing converts to False, so the result is True; a value that cannot convert to Boolean
        ' throws InvalidCastException.
        Dim b As Boolean = CType(value, Boolean)
        Return Not b
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim b As Boolean = CType(value, Boolean)
        Return Not b
    End Function
End Class
End Namespace
