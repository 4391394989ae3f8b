' Shared helpers that check whether a number lies between two bounds given in either order, format
' numbers with a period as decimal separator, and append to a string array.
Imports System.Globalization
Public Class Utils
    Public Shared Function IsBetween(Num1 As Double, Num2 As Double, ToTest As Double) As Boolean
        Return (Math.Min(Num1, Num2) <= ToTest And ToTest <= Math.Max(Num1, Num2))
    End Function

    ''' <summary>
    ''' The "N" format keeps en-US thousands grouping, so d2s(1234.5, 2) gives "1,234.50".
    ''' </summary>
    Public Shared Function d2s(ByVal value As Double, ByVal Decimals As Integer) As String
        Dim nfi As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
        nfi.NumberDecimalDigits = Decimals
        nfi.NumberDecimalSeparator = "."
        Return value.ToString("N", nfi)
    End Function

    Public Shared Sub AddToStringArray(ByRef StringArray As String(), StringToAdd As String)
        Dim index As Integer = UBound(StringArray) + 1
        ' ReDim Preserve copies the whole array, so each append costs time in proportion to its
        ' length.
        ReDim Preserve StringArray(index)
        StringArray(index) = StringToAdd
    End Sub
End Class
