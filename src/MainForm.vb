''' <summary>
''' Loads a G-code file, shows the probing grid over the area it cuts, and writes the probing
''' program and the levelled copy of the file.
''' </summary>
Public Class MainForm

    Private asLines() As String = {}
    Private rectArea As New Rectangle2D

    ''' <summary>
    ''' Reads the file, finds the XY extent of the moves that GenMillFile levels and returns the
    ''' unsupported lines, one per line with its number, or "" when there are none.
    ''' </summary>
    Public Function LoadGCode(ByVal sPath As String) As String
        Dim oProbe As New Probe()
        Dim sUnsupported As String = ""

        asLines = IO.File.ReadAllLines(sPath)
        rectArea = New Rectangle2D
        oProbe.InitVirtual()
        ProgressBar1.Maximum = asLines.Length
        For i As Integer = 0 To UBound(asLines)
            Dim asWords() As String = GCode.LineBreaker(asLines(i))
            If Not GCode.GCodeCheck(Join(asWords, ",")) Then sUnsupported &= "Line " & (i + 1).ToString & ": " & asLines(i) & vbNewLine
            oProbe.ExecLine(asWords)
            ' The same Z that GenMillFile takes: the line's own Z word, else the virtual Z. Only the
            ' codes that ExecLine marks for levelling count, so a G21 at the start adds no origin.
            Dim dZ As Double? = If(oProbe.LastVirtual3D.Z, oProbe.VirtualCoord.Z)
            If dZ <= 0 And InStr("@G0@G00@G1@G01@G73@G83@", "@" & asWords(0) & "@") > 0 Then rectArea.Add(oProbe.VirtualCoord.X, oProbe.VirtualCoord.Y)
            ProgressBar1.Value = i + 1
        Next
        ShowArea()
        Return sUnsupported
    End Function

    Public Sub SaveProbeFile(ByVal sPath As String)
        Dim oProbe As Probe = NewProbe()
        Dim sRet As String = oProbe.CreateProbeHeader

        ProgressBar1.Maximum = oProbe.Points
        For j As Integer = 0 To oProbe.MaxY
            For i As Integer = 0 To oProbe.MaxX
                sRet &= oProbe.CreateProbeCode(i, j)
                ProgressBar1.Value = j * oProbe.PointsX + i + 1
            Next
        Next
        sRet &= oProbe.CreateFooter
        IO.File.WriteAllText(sPath, sRet)
    End Sub

    Public Sub SaveLevelledFile(ByVal sPath As String)
        Dim oProbe As Probe = NewProbe()
        Dim asGenLines() As String = {}

        oProbe.InitVirtual()
        ProgressBar1.Maximum = asLines.Length
        For i As Integer = 0 To UBound(asLines)
            Dim asWords() As String = GCode.LineBreaker(asLines(i))
            oProbe.ExecLine(asWords)
            oProbe.GenMillFile(asGenLines, asWords)
            ProgressBar1.Value = i + 1
        Next
        IO.File.WriteAllText(sPath, oProbe.CreateM312Header & Join(asGenLines, vbNewLine) & vbNewLine)
    End Sub

    Private Function NewProbe() As Probe
        Dim oProbe As New Probe(rectArea, nudSpacing.Value)
        oProbe.PDepth = nudPDepth.Value
        oProbe.PClearance = nudPClearance.Value
        oProbe.ZFeed = nudZFeed.Value
        oProbe.ZSafe = nudZSafe.Value
        Return oProbe
    End Function

    ''' <summary>
    ''' Shows the area and its grid at the current spacing. Without a move at or below Z0 there is
    ''' nothing to probe, and the Save buttons stay disabled.
    ''' </summary>
    Private Sub ShowArea() Handles nudSpacing.ValueChanged
        Dim bArea As Boolean = rectArea.W.HasValue
        btnSaveProbe.Enabled = bArea
        btnSaveLevelled.Enabled = bArea
        If Not bArea Then
            lblArea.Text = "No move at or below Z0"
            Return
        End If
        Dim oProbe As Probe = NewProbe()
        lblArea.Text = "X" & d2s(rectArea.X, 4) & " Y" & d2s(rectArea.Y, 4) & " W" & d2s(rectArea.W, 4) & " H" & d2s(rectArea.H, 4) &
            vbNewLine & "Grid: " & oProbe.PointsX.ToString & " x " & oProbe.PointsY.ToString
    End Sub

    Private Sub btnOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpen.Click
        Using dlgOpen As New OpenFileDialog
            If dlgOpen.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim sUnsupported As String = LoadGCode(dlgOpen.FileName)
            If sUnsupported <> "" Then MsgBox("Unsupported lines:" & vbNewLine & sUnsupported, MsgBoxStyle.Exclamation)
        End Using
    End Sub

    Private Sub btnSaveProbe_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveProbe.Click
        Dim sPath As String = AskSavePath()
        If sPath <> "" Then SaveProbeFile(sPath)
    End Sub

    Private Sub btnSaveLevelled_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveLevelled.Click
        Dim sPath As String = AskSavePath()
        If sPath <> "" Then SaveLevelledFile(sPath)
    End Sub

    Private Function AskSavePath() As String
        Using dlgSave As New SaveFileDialog
            If dlgSave.ShowDialog(Me) = DialogResult.OK Then Return dlgSave.FileName
        End Using
        Return ""
    End Function

End Class
