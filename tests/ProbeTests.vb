''' <summary>
''' Checks grid layout and numbering, the probing program text, and how Level, which replays lines
''' the way SaveLevelledFile does, rewrites cuts at or below Z0 with interpolated depths.
''' </summary>
Public Class ProbeTests

    Private Shared Function Level(ByVal oProbe As Probe, ByVal ParamArray asLines() As String) As String()
        Dim asGenLines() As String = {}
        oProbe.InitVirtual()
        For Each sLine As String In asLines
            Dim asWords() As String = GCode.LineBreaker(sLine)
            oProbe.ExecLine(asWords)
            oProbe.GenMillFile(asGenLines, asWords)
        Next
        Return asGenLines
    End Function

    <Fact>
    Public Sub GridIsStretchedAndNumberedRowByRow()
        Dim aPoints(,) As Point3DCNC = Probe.CreateProbePoints(0, 0, 47, 30, 10)
        ' An area of 47 by 30 at spacing 10 gives 5 by 4 points, stretched to steps of 11.75 and
        ' 10.
        Assert.Equal({4, 3}, {UBound(aPoints, 1), UBound(aPoints, 2)})
        ' Point (1,2) gets parameter 500 + 2 * 5 + 1 = 511, so numbering runs row by row from
        ' #500.
        Assert.Equal(" X11.7500 Y20.0000 Z#511", aPoints(1, 2).ToString())
        aPoints = Probe.CreateProbePoints(0, 5, 8, 0, 10)
        ' A zero-height area still gets a second row, and the grid is 2 wide, so (1,1) is #503 and
        ' Y stays 5.
        Assert.Equal(" X8.0000 Y5.0000 Z#503", aPoints(1, 1).ToString())
    End Sub

    <Fact>
    Public Sub ProbingProgramUsesSettingsAndNumbering()
        Dim oProbe As New Probe(New Rectangle2D(0, 0, 20, 10), 10)
        oProbe.PDepth = -2
        oProbe.ZFeed = 40
        Assert.Contains("(Probes X: 3 Probes Y: 2)" & vbNewLine, oProbe.CreateProbeHeader)
        Assert.Contains("G00 Z25.0000" & vbNewLine & "G00 X0.0000 Y0.0000" & vbNewLine, oProbe.CreateProbeHeader)
        ' Point (2,1) is #505 on a 3-wide grid, and G31 uses PDepth and ZFeed while the result in
        ' #9 is stored in that parameter.
        Assert.Equal("G00 Z10.0000" & vbNewLine & "G00 X20.0000 Y10.0000" & vbNewLine & "G00 Z1.0000" & vbNewLine &
                     "G31 Z-2.0000 F40" & vbNewLine & "M310" & vbNewLine & "#505=#9" & vbNewLine & vbNewLine, oProbe.CreateProbeCode(2, 1))
        Assert.Contains("#8=505" & vbNewLine & "M311" & vbNewLine, oProbe.CreateFooter)
        oProbe.ZSafe = 1500
        Assert.StartsWith("G00 Z1500.0000" & vbNewLine, oProbe.CreateFooter)
    End Sub

    <Fact>
    Public Sub ProbeWithoutGridWritesNothing()
        Dim oProbe As New Probe()
        Assert.Equal("", oProbe.CreateProbeHeader & oProbe.CreateProbeCode(0, 0) & oProbe.CreateFooter & oProbe.CreateM312Header)
    End Sub

    <Fact>
    Public Sub LongCutIsSplitIntoLevelledSegments()
        Dim asOut() As String = Level(New Probe(New Rectangle2D(0, 0, 20, 20), 10), "G0 Z2", "G0 X0 Y0", "G1 Z-0.1", "G1 X12")
        ' After the two unchanged lines, each levelled move takes four lines, so 18 lines mean the
        ' X12 cut is split at X5, X10 and X12.
        Assert.Equal({"G0 X0 Y0", "G1 Z#3"}, {asOut(1), asOut(5)})
        Assert.Equal(18, asOut.Length)
        ' #1 and #2 blend two columns between rows by the Y fraction, then #3 blends them by the X
        ' fraction and adds the -0.1 depth.
        Assert.Equal({"#1 = [#500 + 0.00000 * #503 - 0.00000 * #500]",
                      "#2 = [#501 + 0.00000 * #504 - 0.00000 * #501]",
                      "#3 = [#1 + 0.50000 * #2 - 0.50000 * #1] - 0.1000",
                      "G1 X5.0000 Y0.0000 Z#3"}, asOut.Skip(6).Take(4).ToArray())
        Assert.Equal("#3 = [#1 + 0.20000 * #2 - 0.20000 * #1] - 0.1000", asOut(16))
        Assert.Equal("G1 X12.0000 Y0.0000 Z#3", asOut(17))
    End Sub

    <Fact>
    Public Sub LeftEdgeIsInterpolatedBetweenRows()
        Dim asOut() As String = Level(New Probe(New Rectangle2D(0, 0, 20, 20), 10), "G0 Z2", "G0 X0 Y5", "G1 Z-0.1")
        Assert.Equal("#1 = [#500 + 0.50000 * #503 - 0.50000 * #500]", asOut(2))
        Assert.Equal("#3 = [#1 + 0.00000 * #2 - 0.00000 * #1] - 0.1000", asOut(4))
    End Sub

    <Fact>
    Public Sub MovesAboveZeroAndOtherLinesAreUnchanged()
        Dim asOut() As String = Level(New Probe(New Rectangle2D(0, 0, 20, 20), 10), "G0 Z2", "G1 X15 Y5", "G1 Z-1", "M3 S1000")
        ' Lines above Z0 and lines that are not moves pass through unchanged, and the plunge
        ' between them fills indices 2 to 5.
        Assert.Equal({"G0 Z2", "G1 X15 Y5", "M3 S1000"}, {asOut(0), asOut(1), asOut(6)})
    End Sub

    <Fact>
    Public Sub RepeatedDrillLineKeepsStickyZ()
        Dim oProbe As New Probe(New Rectangle2D(0, 0, 20, 20), 10)
        Dim asOut() As String = Level(oProbe, "G0 Z2", "G83 X5 Y5 Z-2 R1 Q0.5", "G83 X15 Y5")
        ' The Z of the first G83 is still held after a line with no Z word.
        Assert.Equal(-2.0, oProbe.LastVirtual3D.Z)
        Assert.EndsWith(" - 2.0000", asOut(7))
        ' The second drill line gets the held depth and a Z#3 word appended.
        Assert.Equal("G83 X15 Y5 Z#3", asOut(8))
    End Sub

End Class
