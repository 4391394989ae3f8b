''' <summary>
''' Keeps an axis-aligned bounding box as four optional edges, all of them unset while the box is
''' empty. The X, Y, W, H constructor and properties present the box as an origin plus a size, while
''' Left, Bottom, Right and Top expose the edges. Add grows the box to cover coordinates, points or
''' another rectangle through _insX and _insY. Invalidate empties the box, so the next Add starts a
''' new one.
''' </summary>
Public Class Rectangle2D
#Region "-== Declarations ==-"
    Private _dLeft As Double? = Nothing
    Private _dBottom As Double? = Nothing
    Private _dRight As Double? = Nothing
    Private _dTop As Double? = Nothing
#End Region

#Region "-== Constructors ==-"

    Public Sub New()
        _dLeft = Nothing
        _dBottom = Nothing
        _dRight = Nothing
        _dTop = Nothing
    End Sub

    Public Sub New(ByVal rect As Rectangle2D)
        _dLeft = rect.Left
        _dBottom = rect.Bottom
        _dRight = rect.Right
        _dTop = rect.Top
    End Sub

    ''' <summary>
    ''' The edges come from the origin and size, so X=1 and W=3 give Left 1 and Right 4. If any
    ''' argument involved is Nothing, the sum is Nothing too.
    ''' </summary>
    Public Sub New(ByVal X As Double?, ByVal Y As Double?, ByVal W As Double?, ByVal H As Double?)
        _dLeft = X
        _dBottom = Y
        _dRight = X + W
        _dTop = Y + H
    End Sub
#End Region

#Region "-== Properties ==-"
    Public ReadOnly Property X As Double?
        Get
            Return _dLeft
        End Get
    End Property

    Public ReadOnly Property Y As Double?
        Get
            Return _dBottom
        End Get
    End Property

    ''' <summary>
    ''' Derived from the edges on each read, and Nothing while either edge is unset.
    ''' </summary>
    Public ReadOnly Property W As Double?
        Get
            Return _dRight - _dLeft
        End Get
    End Property

    Public ReadOnly Property H As Double?
        Get
            Return _dTop - _dBottom
        End Get
    End Property

    ''' <summary>
    ''' X is at Left
    ''' </summary>
    Public ReadOnly Property Left As Double?
        Get
            Return _dLeft
        End Get
    End Property

    ''' <summary>
    ''' Y is at Bottom
    ''' </summary>
    Public ReadOnly Property Bottom As Double?
        Get
            Return _dBottom
        End Get
    End Property

    ''' <summary>
    ''' X+W is at Right
    ''' </summary>
    Public ReadOnly Property Right As Double?
        Get
            Return _dRight
        End Get
    End Property

    ''' <summary>
    ''' Y+H is at Top
    ''' </summary>
    Public ReadOnly Property Top As Double?
        Get
            Return _dTop
        End Get
    End Property
#End Region

#Region "-== Methods ==-"

    ''' <summary>
    ''' The first value sets both Left and Right, so the box starts with zero width. Later values
    ''' only push the nearer edge outward: starting from 3..3, adding 1 gives 1..3 and adding 5 then
    ''' gives 1..5. An unset X makes both comparisons False, so it leaves edges that are already set
    ''' unchanged.
    ''' </summary>
    Private Sub _insX(ByVal X As Double?)
        If _dLeft.HasValue Then
            If X < _dLeft Then
                _dLeft = X
            ElseIf X > _dRight Then
                _dRight = X
            End If
        Else
            _dLeft = X
            _dRight = X
        End If
    End Sub

    Private Sub _insY(ByVal Y As Double?)
        If _dBottom.HasValue Then
            If Y < _dBottom Then
                _dBottom = Y
            ElseIf Y > _dTop Then
                _dTop = Y
            End If
        Else
            _dBottom = Y
            _dTop = Y
        End If
    End Sub

    Public Sub Add(ByVal X As Double?, ByVal Y As Double?)
        _insX(X)
        _insY(Y)
    End Sub

    Public Sub Add(ByVal point As Point2D)
        _insX(point.X)
        _insY(point.Y)
    End Sub

    ''' <summary>
    ''' Inserts two opposite corners of rect. The unset edges of an empty rect leave this box
    ''' unchanged once it holds values.
    ''' </summary>
    Public Sub Add(ByVal rect As Rectangle2D)
        _insX(rect.Left)
        _insY(rect.Bottom)
        _insX(rect.Right)
        _insY(rect.Top)
    End Sub

    Public Sub Invalidate()
        _dLeft = Nothing
        _dBottom = Nothing
        _dRight = Nothing
        _dTop = Nothing
    End Sub

#End Region
End Class
