''' <summary>
''' Holds a point whose X and Y are optional numbers and whose Z is free text, so Z can carry a
''' value already formatted elsewhere, as Point3D.ToPoint3DCNC does. IsOK checks only X and Y.
''' CompareTo orders points by Y and then by X, with Tolerance deciding when two coordinates count
''' as equal, while Equals needs exact matches. ToString uses the same format codes as Point3D, but
''' only X and Y go through d2s and Z is written as stored.
''' </summary>
Public Class Point3DCNC
#Region "-== Declarations ==-"
    Private _dX As Double? = Nothing
    Private _dY As Double? = Nothing
    Private _sZ As String = ""
    Public Property ToStringFormat As String = "GCO"
    Public Property ToStringDecimals As Integer = 4
    ''' <summary>
    ''' Half-width of the band that Compare builds around the first value. With 0.02, the band
    ''' around 5.00 runs from 4.98 to 5.02.
    ''' </summary>
    Public Tolerance As Double = 0.02
#End Region

#Region "-== Constructors ==-"

    ''' <summary>
    ''' An unset Z is the empty string here rather than Nothing, so the G forms of ToString print
    ''' nothing after " Z".
    ''' </summary>
    Public Sub New()
        _dX = Nothing
        _dY = Nothing
        _sZ = ""
    End Sub

    Public Sub New(ByVal point As Point3DCNC)
        _dX = point.X
        _dY = point.Y
        _sZ = point.Z
    End Sub

    Public Sub New(ByVal X As Double?, ByVal Y As Double?, ByVal Z As String)
        _dX = X
        _dY = Y
        _sZ = Z
    End Sub

    Public Sub New(ByVal point As Point2D)
        _dX = point.X
        _dY = point.Y
        _sZ = ""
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

    Public Property Z As String
        Get
            Return _sZ
        End Get
        Set(value As String)
            _sZ = value
        End Set
    End Property
#End Region

#Region "-== Methods ==-"

    Default Public ReadOnly Property Get2DPoint(ByVal X As Integer, ByVal Y As Integer) As Point2D
        Get
            Return New Point2D(_dX, _dY)
        End Get
    End Property

    ''' <summary>
    ''' Z is text and is not checked, so a point with an empty Z still passes.
    ''' </summary>
    Public Function IsOK() As Boolean
        Return (_dX.HasValue And _dY.HasValue)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Nothing) Then
            Return False
        ElseIf (obj Is Me) Then
            Return True
        ElseIf (Not TypeOf obj Is Point3DCNC) Then
            Return False
        End If

        ' Requires an exact X and Y match and an ordinal match of the Z text. Tolerance is not
        ' used here, unlike in CompareTo. Two unset coordinates are equal.
        Return (_dX.Equals(DirectCast(obj, Point3DCNC).X) And _dY.Equals(DirectCast(obj, Point3DCNC).Y) And _sZ.Equals(DirectCast(obj, Point3DCNC).Z))
    End Function

    ''' <summary>
    ''' Y decides first and X breaks ties, so points sort row by row. Only this point's Tolerance is
    ''' used. Both points need X and Y set, because Compare takes plain Double values. For example,
    ''' (1, 2.00) against (5, 2.01) falls through to X if Utils.IsBetween accepts 2.01 within 1.98
    ''' to 2.02, and then the result is -1.
    ''' </summary>
    Public Function CompareTo(p3dcnc As Point3DCNC) As Integer
        Dim iCompareY As Integer = Compare(_dY, p3dcnc.Y)
        Return IIf(iCompareY = 0, Compare(_dX, p3dcnc.X), iCompareY)
    End Function

    ''' <summary>
    ''' Passes Utils.IsBetween the band Num1 plus and minus Tolerance, upper end first, together
    ''' with Num2. A True result counts as equal and gives 0; otherwise the sign follows Num1 &gt;
    ''' Num2.
    ''' </summary>
    Private Function Compare(ByVal Num1 As Double, ByVal Num2 As Double) As Integer
        Return IIf(Utils.IsBetween(Num1 + Tolerance, Num1 - Tolerance, Num2), 0, IIf(Num1 > Num2, 1, -1))
    End Function

    Public Function ToPoint2d() As Point2D
        Return New Point2D(_dX, _dY)
    End Function

    Public Overrides Function ToString() As String
        Return Me.ToString(_ToStringFormat)
    End Function

    Public Overloads Function ToString(ByVal format As String) As String
        Dim returnString As String = ""
        Select Case format.ToUpper
            Case "X" : returnString = d2s(_dX)
            Case "Y" : returnString = d2s(_dY)
            ' Z is written exactly as stored, with no decimal formatting.
            Case "Z" : returnString = _sZ
            Case "GX" : returnString = " X" & d2s(_dX)
            Case "GY" : returnString = " Y" & d2s(_dY)
            Case "GZ" : returnString = " Z" & _sZ
            Case "GXY" : returnString = " X" & d2s(_dX) & " Y" & d2s(_dY)
            Case "GCO" : returnString = " X" & d2s(_dX) & " Y" & d2s(_dY) & " Z" & _sZ
            Case "CO" : returnString = d2s(_dX) & "," & d2s(_dY) & "," & _sZ
            Case Else : returnString = "WTF?!"
        End Select
        Return returnString
    End Function

    ''' <summary>
    ''' Formats a numeric X or Y with ToStringDecimals fixed decimals and a period separator,
    ''' whatever the machine's culture is. An unset value prints as "(null)".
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

#End Region
End Class
