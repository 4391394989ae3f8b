' Holds an X and Y coordinate pair, either of which may be unset, and formats it as text for
' G-code lines. IsOK reports whether both values are set, and Distance returns Nothing unless both
' points are complete. The parameterless ToString uses ToStringFormat, and each number goes
' through d2s with ToStringDecimals digits.
Imports System.Globalization

Public Class Point2D
    Private _dX As Double?
    Private _dY As Double?
    Public Sub New()
        _dX = Nothing
        _dY = Nothing
    End Sub

    ''' <summary>
    ''' Only the coordinates are taken over; ToStringFormat and ToStringDecimals start at their
    ''' defaults.
    ''' </summary>
    Public Sub New(point As Point2D)
        _dX = point.X
        _dY = point.Y
    End Sub

    Public Sub New(X As Double?, Y As Double?)
        _dX = X
        _dY = Y
    End Sub

    Property X As Double?
        Get
            X = _dX
        End Get
        Set(value As Double?)
            _dX = value
        End Set
    End Property

    Property Y As Double?
        Get
            Y = _dY
        End Get
        Set(value As Double?)
            _dY = value
        End Set
    End Property

    Property ToStringFormat As String = "GCO"

    Property ToStringDecimals As Integer = 4

    Function Distance(other As Point2D) As Double?
        If IsOK() And other.IsOK() Then
            ' Euclidean distance, so (0,0) to (3,4) gives 5.
            Return Math.Sqrt((other.X - _dX) ^ 2 + (other.Y - _dY) ^ 2)
        Else
            Return Nothing
        End If
    End Function

    Function Distance(otherX As Double?, otherY As Double?) As Double?
        If IsOK() And otherX.HasValue And otherY.HasValue Then
            Return Math.Sqrt((otherX - _dX) ^ 2 + (otherY - _dY) ^ 2)
        Else
            Return Nothing
        End If
    End Function

    Public Function IsOK() As Boolean
        IsOK = _dX.HasValue And _dY.HasValue
    End Function

    Public Overrides Function ToString() As String
        Return ToString(_ToStringFormat)
    End Function

    Public Overloads Function ToString(format As String) As String
        Dim sResult As String = ""
        Select Case format.ToUpper
            Case "X"
                sResult = d2s(_dX)
            Case "Y"
                sResult = d2s(_dY)
            Case "GX" ' GCode X
                sResult = " X" + d2s(_dX)
            Case "GY" ' GCode Y
                sResult = " Y" + d2s(_dY)
            Case "GXY"
                sResult = " X" + d2s(_dX) + " Y" + d2s(_dY)
            Case "GCO"
                ' Same text as "GXY", with a leading space so it can be appended to a line, so
                ' X=1, Y=2 gives " X1.0000 Y2.0000".
                sResult = " X" + d2s(_dX) + " Y" + d2s(_dY)
            Case "CO"
                sResult = d2s(_dX) + "," + d2s(_dY)
            Case Else
                sResult = "WTF?!"
        End Select
        Return sResult
    End Function

    Private Function d2s(ByRef value As Double?) As String
        Dim myNumberFormat As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat

        ' The "F" format below has no precision digit, so it takes its decimals from
        ' NumberDecimalDigits.
        myNumberFormat.NumberDecimalDigits = _ToStringDecimals
        myNumberFormat.NumberDecimalSeparator = "."
        If value.HasValue Then
            ' The "F" format adds no thousands separators: 1234.5 with 4 decimals gives
            ' "1234.5000".
            d2s = value.Value.ToString("F", myNumberFormat)
        Else
            ' A missing coordinate prints as "(null)", as in " X(null) Y2.0000".
            d2s = "(null)"
        End If
    End Function
End Class
