''' <summary>
''' Holds a point with three optional coordinates, where Nothing marks an unset one. Constructors
''' and SetTo copy values from another point or from a Point2D, which leaves Z unset. IsOK reports
''' whether all three coordinates are set, and DistanceXY measures in the XY plane only. ToString
''' renders the coordinates as text through d2s, using ToStringFormat and ToStringDecimals.
''' ToPoint3DCNC turns Z into that same text for a Point3DCNC.
''' </summary>
Public Class Point3D
#Region "-== Declarations ==-"
    Private _dX As Double? = Nothing
    Private _dY As Double? = Nothing
    Private _dZ As Double? = Nothing
    Public Property ToStringFormat As String = "GCO"
    Public Property ToStringDecimals As Integer = 4
#End Region

#Region "-== Constructors ==-"

    Public Sub New()
        _dX = Nothing
        _dY = Nothing
        _dZ = Nothing
    End Sub

    ''' <summary>
    ''' Copies the three values as they are at this moment, so later changes to either point do not
    ''' affect the other.
    ''' </summary>
    Public Sub New(ByVal point As Point3D)
        _dX = point.X
        _dY = point.Y
        _dZ = point.Z
    End Sub

    Public Sub New(ByVal X As Double?, ByVal Y As Double?, ByVal Z As Double?)
        _dX = X
        _dY = Y
        _dZ = Z
    End Sub

    Public Sub New(ByVal point As Point2D)
        _dX = point.X
        _dY = point.Y
        _dZ = Nothing
    End Sub
#End Region

#Region "-== Properties ==-"
    Public Property X As Double?
        Get
            Return _dX
        End Get
        Set(value As Double?)
            _dX = value
        End Set
    End Property

    Public Property Y As Double?
        Get
            Return _dY
        End Get
        Set(value As Double?)
            _dY = value
        End Set
    End Property

    Public Property Z As Double?
        Get
            Return _dZ
        End Get
        Set(value As Double?)
            _dZ = value
        End Set
    End Property
#End Region

#Region "-== Methods ==-"

    Public Sub SetTo(ByVal point As Point3D)
        _dX = point.X
        _dY = point.Y
        _dZ = point.Z
    End Sub

    ''' <summary>
    ''' Builds a new Point2D from the current X and Y on each read and drops Z. Neither index
    ''' argument is read.
    ''' </summary>
    Default Public ReadOnly Property Get2DPoint(ByVal X As Integer, ByVal Y As Integer) As Point2D
        Get
            Return New Point2D(_dX, _dY)
        End Get
    End Property

    ''' <summary>
    ''' Uses only X and Y, so Z plays no part. From (0,0) to (3,4) the result is 5.
    ''' </summary>
    Public Function DistanceXY(ByVal _other As Point3D) As Double
        Return Math.Sqrt(Math.Pow((_other.X - _dX), 2) + Math.Pow((_other.Y - _dY), 2))
    End Function

    ''' <summary>
    ''' And evaluates all three operands, and the result is True only when X, Y and Z all hold
    ''' values.
    ''' </summary>
    Public Function IsOK() As Boolean
        Return (_dX.HasValue And _dY.HasValue And _dZ.HasValue)
    End Function

    ''' <summary>
    ''' Z travels as text formatted by d2s. With 4 decimals, a Z of 1.5 becomes "1.5000" and an
    ''' unset Z becomes "(null)". The new point keeps its own ToStringFormat and ToStringDecimals
    ''' defaults rather than taking this point's.
    ''' </summary>
    Public Function ToPoint3DCNC() As Point3DCNC
        Return New Point3DCNC(_dX, _dY, d2s(_dZ))
    End Function

    Public Overrides Function ToString() As String
        Return Me.ToString(_ToStringFormat)
    End Function

    ''' <summary>
    ''' The format is matched without regard to case. Codes starting with G put a space and the axis
    ''' letter before each value. For X=1, Y=2 and an unset Z with 4 decimals, GCO gives " X1.0000
    ''' Y2.0000 Z(null)" and CO gives "1.0000,2.0000,(null)".
    ''' </summary>
    Public Overloads Function ToString(ByVal format As String) As String
        Dim returnString As String = ""

        Select Case format.ToUpper
            Case "X" : returnString = d2s(_dX)
            Case "Y" : returnString = d2s(_dY)
            Case "Z" : returnString = d2s(_dZ)
            Case "GX" : returnString = " X" & d2s(_dX)
            Case "GY" : returnString = " Y" & d2s(_dY)
            Case "GZ" : returnString = " Z" & d2s(_dZ)
            Case "GXY" : returnString = " X" & d2s(_dX) & " Y" & d2s(_dY)
            Case "GCO" : returnString = " X" & d2s(_dX) & " Y" & d2s(_dY) & " Z" & d2s(_dZ)
            Case "CO" : returnString = d2s(_dX) & "," & d2s(_dY) & "," & d2s(_dZ)
            ' Any other code yields a fixed marker string instead of throwing.
            Case Else : returnString = "WTF?!"
        End Select

        Return returnString
    End Function

    ''' <summary>
    ''' Uses a fresh en-US culture so that output never depends on the machine's regional settings.
    ''' Its NumberFormat is writable because the instance is new. "F" pads to the set number of
    ''' decimals, so 2 becomes "2.0000". It groups no thousands, so 1234.5 becomes "1234.5000".
    ''' </summary>
    Private Function d2s(ByRef value As Double?) As String
        Dim ci As New Globalization.CultureInfo("en-US", False)
        Dim nfi As Globalization.NumberFormatInfo = ci.NumberFormat
        nfi.NumberDecimalDigits = _ToStringDecimals
        nfi.NumberDecimalSeparator = "."
        If value.HasValue Then
            Return value.Value.ToString("F", nfi)
        Else
            Return "(null)"
        End If
    End Function

    ''' <summary>
    ''' Exact comparison of all three coordinates, with no tolerance applied. Two unset coordinates
    ''' are equal, and an unset one differs from a set one.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Nothing) Then
            Return False
        ElseIf (obj Is Me) Then
            Return True
        ElseIf (Not TypeOf obj Is Point3D) Then
            Return False
        End If

        Return (_dX.Equals(DirectCast(obj, Point3D).X) And _dY.Equals(DirectCast(obj, Point3D).Y) And _dZ.Equals(DirectCast(obj, Point3D).Z))
    End Function
#End Region

End Class
