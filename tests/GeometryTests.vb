''' <summary>
''' Checks Rectangle2D growth and reset, tolerant point ordering, equality with unset coordinates,
''' and the text formats of the point types.
''' </summary>
Public Class GeometryTests

    <Fact>
    Public Sub RectangleGrowsFromEmptyAndInvalidates()
        Dim rect As New Rectangle2D
        Assert.Null(rect.W)
        rect.Add(5, 5)
        rect.Add(New Point2D(1, 8))
        rect.Add(3, 2)
        ' The box of (5,5), (1,8) and (3,2) runs from X1 to X5 and from Y2 to Y8, so W is 4 and H
        ' is 6.
        Assert.Equal({1.0, 2.0, 4.0, 6.0}, {rect.X.Value, rect.Y.Value, rect.W.Value, rect.H.Value})
        rect.Invalidate()
        rect.Add(7, 9)
        ' After Invalidate the next point starts a fresh box of zero size.
        Assert.Equal({7.0, 9.0, 0.0, 0.0}, {rect.X.Value, rect.Y.Value, rect.W.Value, rect.H.Value})
    End Sub

    <Fact>
    Public Sub CompareToUsesToleranceYThenX()
        Dim p As New Point3DCNC(10, 10, "")
        ' Differences of 0.01 in X and Y count as equal, and the Z text plays no part.
        Assert.Equal(0, p.CompareTo(New Point3DCNC(10.01, 9.99, "#1")))
        ' An X that is 0.05 larger is beyond the tolerance, so p sorts first.
        Assert.Equal(-1, p.CompareTo(New Point3DCNC(10.05, 10, "")))
        Assert.Equal(1, p.CompareTo(New Point3DCNC(0, 9.9, "")))
    End Sub

    <Fact>
    Public Sub EqualsComparesUnsetCoordinates()
        Assert.True(New Point3D(New Point2D(1, 2)).Equals(New Point3D(1, 2, Nothing)))
        ' An unset Z is not equal to Z0.
        Assert.False(New Point3D(1, 2, Nothing).Equals(New Point3D(1, 2, 0)))
        Assert.False(New Point3DCNC(Nothing, 2, "#1").Equals(New Point3DCNC(1, 2, "#1")))
    End Sub

    <Fact>
    Public Sub FormatsAndNullCoordinates()
        Assert.Equal(" X1.0000 Y(null) Z2.5000", New Point3D(1, Nothing, 2.5).ToString())
        Assert.Equal(" X1.0000 Y2.0000", New Point3D(1, 2, Nothing).ToString("gxy"))
        Assert.Equal(" X1.5000 Y(null) Z#500", New Point3DCNC(1.5, Nothing, "#500").ToString())
        Assert.Equal(" X1.0000 Y(null)", New Point2D(1, Nothing).ToString("GCO"))
        ' CO gives bare comma-separated values, and no format adds thousands separators.
        Assert.Equal("1234.5000,-1000.0000,2000.0000", New Point3D(1234.5, -1000, 2000).ToString("CO"))
        Assert.Equal(" X1234.5000 Y1000.0000 Z#3", New Point3DCNC(1234.5, 1000, "#3").ToString())
        Assert.Equal(" X1234.5000 Y1000.0000", New Point2D(1234.5, 1000).ToString())
    End Sub

End Class
