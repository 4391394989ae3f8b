''' <summary>
''' Builds a rectangular grid of probe points, writes the G-code that probes each point into its own
''' numbered variable, and rewrites milling lines so their Z becomes an expression on those
''' variables. A constructor fills the grid and bounds. The probing program is then
''' CreateProbeHeader, CreateProbeCode for each grid point, and CreateFooter. A levelled program
''' starts with CreateM312Header. After InitVirtual, each input line goes through ExecLine, which
''' updates a tracked position, motion mode, sticky cycle words and inherited F/S. GenMillFile must
''' follow ExecLine for the same line, because it reads the position before and after that line to
''' decide which lines to append.
''' </summary>
Public Class Probe

    ''' <summary>
    ''' Longest XY piece a long G01 move is cut into, so that every piece gets its own interpolated
    ''' Z.
    ''' </summary>
    Private Const _dSegmentLength As Double = 5
    Private Const _bDebug As Boolean = False
    ''' <summary>
    ''' Names of the G-code variables the generated lines assign: the two edge heights found along
    ''' Y, and the final Z used by the rewritten move.
    ''' </summary>
    Private Const _sVTemp1 As String = "#1"
    Private Const _sVTemp2 As String = "#2"
    Private Const _sVTempZ As String = "#3"

    ''' <summary>
    ''' Indexed (column, row): the column runs along X and the row along Y. Each point's Z is text
    ''' naming the variable (#500 upwards) that holds its probed height.
    ''' </summary>
    Private aPoints(,) As Point3DCNC
    ''' <summary>
    ''' Upper bounds of the grid, kept at -1 while there is no grid, so PointsX, PointsY and Points
    ''' all give 0.
    ''' </summary>
    Private iMX As Integer = -1
    Private iMY As Integer = -1
    Private bValid As Boolean = False

    ''' <summary>
    ''' Origin and size of the probed rectangle, used by IsPointInside to decide whether a position
    ''' is levelled from its four neighbours.
    ''' </summary>
    Private dX, dY, dW, dH As Double
    ''' <summary>
    ''' Tracked position after the current line, and a copy taken before it. The XY distance between
    ''' the two decides whether a move is split.
    ''' </summary>
    Private p3dVirtual, p3dVBeforeExec As Point3D
    ''' <summary>
    ''' Holds only the coordinates written on the last executed line. The CNC form keeps Z as text,
    ''' so a word such as Z#3 survives as "#3".
    ''' </summary>
    Private p3dVLast As Point3D
    Private p3dcVLast As Point3DCNC
    ''' <summary>
    ''' The previous mode starts as "-", so the first motion line always counts as a mode change and
    ''' clears the sticky values.
    ''' </summary>
    Private sGroup1 As String = "G00"
    Private sPrevGroup1 As String = "-"
    ''' <summary>
    ''' Last F and S seen. They start at 0, and InitVirtual does not reset them.
    ''' </summary>
    Private iInheritF As Integer? = 0
    Private iInheritS As Integer? = 0
    ''' <summary>
    ''' Q, R and Z words of a G73/G83 cycle. They are kept while the same cycle mode repeats, so
    ''' later cycle lines without them still know them.
    ''' </summary>
    Private dStickyQ, dStickyR, dStickyZ As Double?
    Private bNeedInterpolation As Boolean = False

    Private _ToStringDecimals As Integer = 4

    Public ZFeed As Integer = 25
    Public PDepth As Double = -1
    Public PClearance As Double = 1
    Public PSpacing As Double = 10
    Public ZSafe As Double = 25

    Public ReadOnly Property MaxX As Integer
        Get
            Return iMX
        End Get
    End Property

    Public ReadOnly Property MaxY As Integer
        Get
            Return iMY
        End Get
    End Property

    Public ReadOnly Property PointsX As Integer
        Get
            Return (iMX + 1)
        End Get
    End Property

    Public ReadOnly Property PointsY As Integer
        Get
            Return (iMY + 1)
        End Get
    End Property

    Public ReadOnly Property Points As Integer
        Get
            Return (PointsX * PointsY)
        End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            Return bValid
        End Get
    End Property

    Default Public ReadOnly Property GetPoint(X As Integer, Y As Integer) As Point3DCNC
        Get
            Return aPoints(X, Y)
        End Get
    End Property

    Public ReadOnly Property Get2DPoint(X As Integer, Y As Integer) As Point2D
        Get
            Return New Point2D(aPoints(X, Y).X, aPoints(X, Y).Y)
        End Get
    End Property

    ''' <summary>
    ''' How many decimals should be written when outputting values
    ''' </summary>
    ''' <value>Decimals</value>
    ''' <returns>Decimals</returns>
    Public Property ToStringDecimals As Integer
        Get
            Return _ToStringDecimals
        End Get
        Set(value As Integer)
            _ToStringDecimals = value
        End Set
    End Property

    Public ReadOnly Property VirtualCoord As Point3D
        Get
            Return p3dVirtual
        End Get
    End Property

    Public ReadOnly Property LastVirtual3D As Point3D
        Get
            Return p3dVLast
        End Get
    End Property

    Public ReadOnly Property LastVirtual3DCNC As Point3DCNC
        Get
            Return p3dcVLast
        End Get
    End Property

    Public ReadOnly Property LastGroup1 As String
        Get
            Return sGroup1
        End Get
    End Property

    Public ReadOnly Property Sticky As String
        Get
            Dim sRet As String = ""
            If dStickyQ.HasValue Then sRet = "Q" & d2s(dStickyQ)
            If dStickyR.HasValue Then sRet = IIf(sRet = "", "", sRet & " ") & "R" & d2s(dStickyR)
            If dStickyZ.HasValue Then sRet = IIf(sRet = "", "", sRet & " ") & "Z" & d2s(dStickyZ)
            Return sRet
        End Get
    End Property

    Public ReadOnly Property Inherit As String
        Get
            Dim sRet As String = ""
            sRet = IIf(iInheritF.HasValue, "F" & iInheritF.Value.ToString, "")
            sRet = IIf(sRet = "", "", sRet & " ") & IIf(iInheritS.HasValue, "S" & iInheritS.Value.ToString, "")
            Return sRet
        End Get
    End Property

    ''' <summary>
    ''' Leaves the object without a grid, so every code generator returns "". The settings are set
    ''' back to the same defaults as the field initializers.
    ''' </summary>
    Public Sub New()
        Invalidate()
        ZFeed = 25
        PDepth = -1
        PClearance = 1
        PSpacing = 10
        ZSafe = 25
    End Sub

    ''' <summary>
    ''' Stores the rectangle for the inside tests done by FindPoint. The grid may use a slightly
    ''' larger spacing than Spacing so that it spans the full size.
    ''' </summary>
    Public Sub New(X As Double, Y As Double, W As Double, H As Double, Spacing As Double)
        aPoints = CreateProbePoints(X, Y, W, H, Spacing)
        iMX = UBound(aPoints, 1)
        iMY = UBound(aPoints, 2)
        dX = X
        dY = Y
        dW = W
        dH = H
        PSpacing = Spacing
        bValid = True
    End Sub

    Public Sub New(Rect As Rectangle2D, Spacing As Double)
        aPoints = CreateProbePoints(Rect, Spacing)
        iMX = UBound(aPoints, 1)
        iMY = UBound(aPoints, 2)
        dX = Rect.X
        dY = Rect.Y
        dW = Rect.W
        dH = Rect.H
        PSpacing = Spacing
        bValid = True
    End Sub

    Public Sub Invalidate()
        aPoints = Nothing
        iMX = -1
        iMY = -1
        bValid = False
    End Sub

    Public Shared Function CreateProbePoints(X As Double, Y As Double, W As Double, H As Double, Spacing As Double) As Point3DCNC(,)
        ' This counts intervals, not points, and at least one. The spacing is then stretched so
        ' the grid spans exactly W. For W 47 and Spacing 10: 4 intervals of 11.75 give 5 columns.
        Dim iPW As Integer = Math.Max(Int(W / Spacing), 1)
        Dim iPH As Integer = Math.Max(Int(H / Spacing), 1)
        Dim iPC As Integer
        Dim dSW As Double = W / iPW
        Dim dSH As Double = H / iPH

        ' Both bounds are inclusive, so there are (iPW+1) x (iPH+1) points. W 47, H 20 and Spacing
        ' 10 give 4 x 2 intervals and 5 x 3 = 15 points.
        Dim aProbes(iPW, iPH) As Point3DCNC
        ' Variables are numbered from 500, X fastest and then row by row, so point (i, j) gets 500
        ' + j*(iPW+1) + i. With 5 columns, (2, 1) gets #507, and CreateFooter relies on the last
        ' one being 500 + Points - 1.
        iPC = 500
        For j As Integer = 0 To iPH
            For i As Integer = 0 To iPW
                aProbes(i, j) = New Point3DCNC(X + i * dSW, Y + j * dSH, "#" & iPC.ToString)
                iPC += 1
            Next i
        Next j

        Return aProbes
    End Function

    Public Shared Function CreateProbePoints(Rect As Rectangle2D, Spacing As Double) As Point3DCNC(,)
        Return CreateProbePoints(Rect.X, Rect.Y, Rect.W, Rect.H, Spacing)
    End Function

    ''' <summary>
    ''' Goes to the safe height and the first grid point, touches off from Z5 and zeroes Z there
    ''' with G92. It then repeats the probe from the clearance height at ZFeed and zeroes again, so
    ''' later results are heights relative to that point.
    ''' </summary>
    Public Function CreateProbeHeader() As String
        Dim sRet As String = ""
        If Not bValid Then Return ""

        sRet += "(Generated by VB .NET AutoLeveller v" & Application.ProductVersion & " on " & Now.ToString & ")" & vbNewLine
        sRet += "(Copyright 2014-2015 Peter Example)" & vbNewLine
        sRet += "(Based on AutoLeveller Version: 0.8.5 by Martin Sample PhD, www.levelling-sample.example)" & vbNewLine
        sRet += vbNewLine
        sRet += "(Probes X: " & PointsX.ToString & " Probes Y: " & PointsY.ToString & ")" & vbNewLine
        sRet += vbNewLine
        sRet += "( **** Start of probing code **** )" & vbNewLine
        sRet += vbNewLine
        sRet += "G21" & vbNewLine
        sRet += "G90" & vbNewLine
        sRet += vbNewLine
        sRet += "G00 Z" & d2s(ZSafe) & vbNewLine
        sRet += "G00" & aPoints(0, 0).ToString("GXY") & vbNewLine
        sRet += "G00 Z5" & vbNewLine
        sRet += "G31 Z-10 F50" & vbNewLine
        sRet += "G92 Z0" & vbNewLine
        sRet += "G00 Z" & d2s(PClearance) & vbNewLine
        sRet += "G31 Z" & d2s(PDepth) & " F" & ZFeed.ToString & vbNewLine
        sRet += "G92 Z0" & vbNewLine
        sRet += vbNewLine

        Return sRet
    End Function

    ''' <summary>
    ''' For one grid cell, lifts, moves over it, probes to PDepth and then copies #9 into the cell's
    ''' own variable after M310. Every cell from (0,0) to (MaxX,MaxY) needs one call for all
    ''' variables to be set.
    ''' </summary>
    Public Function CreateProbeCode(X, Y) As String
        Dim sRet As String = ""
        If Not bValid Then Return ""

        sRet += "G00 Z10.0000" & vbNewLine
        sRet += "G00" & aPoints(X, Y).ToString("GXY") & vbNewLine
        sRet += "G00 Z" & d2s(PClearance) & vbNewLine
        sRet += "G31 Z" & d2s(PDepth) & " F" & ZFeed.ToString & vbNewLine
        sRet += "M310" & vbNewLine
        sRet += aPoints(X, Y).ToString("Z") & "=#9" & vbNewLine
        sRet += vbNewLine

        Return sRet
    End Function

    ''' <summary>
    ''' Returns to the safe height and the first point, then sets #8 to the number of the last probe
    ''' variable before M311. For 15 points this writes "#8=514".
    ''' </summary>
    Public Function CreateFooter() As String
        Dim sRet As String = ""
        If Not bValid Then Return ""

        sRet += "G00 Z" & d2s(ZSafe) & vbNewLine
        sRet += "G00" & aPoints(0, 0).ToString("GXY") & vbNewLine
        sRet += vbNewLine
        sRet += "#8=" & (500 + Points - 1) & vbNewLine
        sRet += "M311" & vbNewLine
        sRet += vbNewLine
        sRet += "( **** End of probing **** )" & vbNewLine
        sRet += vbNewLine
        sRet += "M2" & vbNewLine

        Return sRet
    End Function

    ''' <summary>
    ''' Uses the same comment block as the probing header but has no moves: after M312 the levelled
    ''' lines follow.
    ''' </summary>
    Public Function CreateM312Header() As String
        Dim sRet As String = ""
        If Not bValid Then Return ""

        sRet += "(Generated by VB .NET AutoLeveller v" & Application.ProductVersion & " on " & Now.ToString & ")" & vbNewLine
        sRet += "(Copyright 2014-2015 Peter Example)" & vbNewLine
        sRet += "(Based on AutoLeveller Version: 0.8.5 by Martin Sample PhD, www.levelling-sample.example)" & vbNewLine
        sRet += vbNewLine
        sRet += "(Probes X: " & PointsX.ToString & " Probes Y: " & PointsY.ToString & ")" & vbNewLine
        sRet += vbNewLine
        sRet += "( **** Loading probe results **** )" & vbNewLine
        sRet += vbNewLine
        sRet += "M312" & vbNewLine
        sRet += vbNewLine
        sRet += "( **** Start of levelled code **** )" & vbNewLine
        sRet += vbNewLine

        Return sRet
    End Function

    ''' <summary>
    ''' Formats with _ToStringDecimals, so 12.3456789 becomes "12.3457" and -1 becomes "-1.0000". A
    ''' missing value gives the literal text "Nothing".
    ''' </summary>
    Private Function d2s(value As Double?) As String
        If Not value.HasValue Then Return "Nothing"
        Dim dV As Double = value
        ' An en-US format with "." keeps output independent of the machine culture. The "F" format
        ' groups no thousands, so the numbers stay valid in G-code.
        Dim sCInfo As Globalization.NumberFormatInfo = New Globalization.CultureInfo("en-US", False).NumberFormat
        sCInfo.NumberDecimalDigits = _ToStringDecimals
        sCInfo.NumberDecimalSeparator = "."
        Return dV.ToString("F", sCInfo)
    End Function

    ''' <summary>
    ''' Same as the other overload but with a fixed number of decimals. SubInterpolate uses 5 here.
    ''' </summary>
    Private Function d2s(value As Double?, iDecimals As Integer) As String
        If Not value.HasValue Then Return "Nothing"
        Dim dV As Double = value
        Dim sCInfo As Globalization.NumberFormatInfo = New Globalization.CultureInfo("en-US", False).NumberFormat
        sCInfo.NumberDecimalDigits = iDecimals
        sCInfo.NumberDecimalSeparator = "."
        Return dV.ToString("F", sCInfo)
    End Function

    ''' <summary>
    ''' Must run before the first ExecLine so the tracked position starts at the origin and the
    ''' first motion line counts as a mode change. F and S are left as they are.
    ''' </summary>
    Public Sub InitVirtual()
        p3dVirtual = New Point3D(0, 0, 0)
        p3dVBeforeExec = New Point3D(0, 0, 0)
        p3dVLast = New Point3D
        p3dcVLast = New Point3DCNC
        dStickyQ = Nothing
        dStickyR = Nothing
        dStickyZ = Nothing
        sGroup1 = "G00"
        sPrevGroup1 = "-"
        bNeedInterpolation = False
    End Sub

    ''' <summary>
    ''' Only G0/G00, G1/G01, G73 and G83 as the first word set the motion mode and ask for
    ''' interpolation. For G73/G83, Z is a cycle depth and does not move the tracked position. Any
    ''' other first word keeps the mode but turns interpolation off for this line.
    ''' </summary>
    Public Sub ExecLine(asLine() As String)
        'check all commands, handle normal codes and modinters
        p3dVBeforeExec = New Point3D(p3dVirtual)
        bNeedInterpolation = True
        Select Case asLine(0)
            Case "G0", "G00"
                sGroup1 = "G00"
                GetExecParams(asLine, "XYZ")
            Case "G1", "G01"
                sGroup1 = "G01"
                GetExecParams(asLine, "XYZ")
            Case "G73"
                sGroup1 = "G73"
                GetExecParams(asLine, "XY")
            Case "G83"
                sGroup1 = "G83"
                GetExecParams(asLine, "XY")
            Case Else
                GetExecParams(asLine, "XYZ")
                bNeedInterpolation = False
        End Select
    End Sub

    ''' <summary>
    ''' Splits the raw text into words with GCode.LineBreaker, then runs the word-array overload.
    ''' </summary>
    Public Sub ExecLine(Line As String)
        Dim asWords() As String = GCode.LineBreaker(Line)
        ExecLine(asWords)
    End Sub

    ''' <summary>
    ''' ModCoord lists the axes that move the tracked position. Every axis word still goes into the
    ''' last-line points, and F, S, Q and R are read whatever the mode.
    ''' </summary>
    Private Sub GetExecParams(ByRef asWords() As String, ModCoord As String)
        Dim dTemp As Double = 0
        Dim sTempNC As String = ""

        p3dVLast = New Point3D
        p3dcVLast = New Point3DCNC
        ' "(null)" marks that the line had no Z word, unless a sticky cycle Z or a Z word replaces
        ' it below.
        p3dcVLast.Z = "(null)"

        ' When the mode repeats a G73/G83 cycle, the remembered depth is put into the last-line Z
        ' so a line carrying only X/Y still has it. On a mode change, all three sticky values are
        ' dropped.
        If sGroup1 = sPrevGroup1 Then
            If InStr("@G73@G83@", sGroup1) <> 0 Then
                p3dVLast.Z = dStickyZ
                p3dcVLast.Z = d2s(dStickyZ)
            End If
        Else
            dStickyQ = Nothing
            dStickyR = Nothing
            dStickyZ = Nothing
            sPrevGroup1 = sGroup1
        End If

        For Each sWord As String In asWords
            ' The comma copy is used only for the IsNumeric test. The value itself is parsed by
            ' Val, which reads "." whatever the culture, so "X12.5" gives 12.5.
            sTempNC = Replace(sWord, ".", ",")
            Select Case Left(sWord, 1)
                Case "X"
                    If IsNumeric(Mid(sTempNC, 2)) Then
                        dTemp = Val(Mid(sWord, 2))
                        p3dVLast.X = dTemp
                        p3dcVLast.X = dTemp
                        If InStr(ModCoord.ToUpper, "X") > 0 Then p3dVirtual.X = dTemp
                    End If
                Case "Y"
                    If IsNumeric(Mid(sTempNC, 2)) Then
                        dTemp = Val(Mid(sWord, 2))
                        p3dVLast.Y = dTemp
                        p3dcVLast.Y = dTemp
                        If InStr(ModCoord.ToUpper, "Y") > 0 Then p3dVirtual.Y = dTemp
                    End If
                Case "Z"
                    If IsNumeric(Mid(sTempNC, 2)) Then
                        dTemp = Val(Mid(sWord, 2))
                        p3dVLast.Z = dTemp
                        If InStr("@G73@G83@", sGroup1) <> 0 Then dStickyZ = dTemp
                        If InStr(ModCoord.ToUpper, "Z") > 0 Then p3dVirtual.Z = dTemp
                    End If
                    ' Keeps the text after Z even when it is not a number, so an expression such
                    ' as Z#3 passes through in the CNC form.
                    p3dcVLast.Z = Mid(sWord, 2)
                Case "Q"
                    If IsNumeric(Mid(sTempNC, 2)) Then
                        ' Q and R are remembered only in G73/G83 modes and are ignored otherwise.
                        If InStr("@G73@G83@", sGroup1) <> 0 Then dStickyQ = Val(Mid(sWord, 2))
                    End If
                Case "R"
                    If IsNumeric(Mid(sTempNC, 2)) Then
                        If InStr("@G73@G83@", sGroup1) <> 0 Then dStickyR = Val(Mid(sWord, 2))
                    End If
                Case "F"
                    If IsNumeric(Mid(sTempNC, 2)) Then
                        ' CInt rounds to the nearest whole number, so F1500.7 becomes 1501.
                        iInheritF = CInt(Val(Mid(sWord, 2)))
                    End If
                Case "S"
                    If IsNumeric(Mid(sTempNC, 2)) Then
                        iInheritS = CInt(Val(Mid(sWord, 2)))
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Picks the line's own Z if it has one, otherwise the tracked Z. The tiny positive default
    ''' means a line with no Z anywhere counts as above zero and is copied unchanged. Only motion
    ''' lines at or below Z 0 are levelled.
    ''' </summary>
    Public Sub GenMillFile(ByRef GenLines() As String, aCurrentWords() As String)
        Dim sOriginal As String = GCode.LineBuilder(aCurrentWords)
        Dim dActualZ As Double = 0.000000000001
        If p3dVirtual.Z.HasValue Then
            dActualZ = p3dVirtual.Z
        End If
        If p3dVLast.Z.HasValue Then
            dActualZ = p3dVLast.Z
        End If

        If bNeedInterpolation Then
            If dActualZ <= 0 Then
                Dim dDist As Double = p3dVBeforeExec.DistanceXY(p3dVirtual)
                ' Only G1 moves longer than the segment length are split. A G01 move from (0,0) to
                ' (12,0) becomes pieces ending at X 5, 10 and 12, and each piece gets its own
                ' variable assignments.
                Dim bNeedRecursive As Boolean? = dDist > _dSegmentLength And GCode.DoubleFromWords(aCurrentWords, "G") = 1
                Dim p3dSegment As Point3D
                If bNeedRecursive Then
                    p3dSegment = New Point3D(p3dVBeforeExec)
                    Do
                        ' Each step advances at most one segment length towards the end point. The
                        ' loop stops when the piece ends exactly on the tracked position.
                        p3dSegment.SetTo(ReduceSegmentLine(p3dSegment, p3dVirtual, _dSegmentLength))
                        GenBilinear(GenLines, p3dSegment, dActualZ)
                        GCode.SetWord(aCurrentWords, "X", "X" & d2s(p3dSegment.X))
                        GCode.SetWord(aCurrentWords, "Y", "Y" & d2s(p3dSegment.Y))
                        ' The Z word is replaced by the variable that GenBilinear assigned in the
                        ' lines just before, so each piece moves at its own levelled depth.
                        GCode.SetWord(aCurrentWords, "Z", "Z" & _sVTempZ)
                        GCode.SortWords(aCurrentWords)
                        AddToStringArray(GenLines, GCode.LineBuilder(aCurrentWords))
                    Loop Until p3dSegment.Equals(p3dVirtual)
                Else
                    ' Short moves and G00 moves are levelled only at their end point.
                    GenBilinear(GenLines, p3dVirtual, dActualZ)
                    GCode.SetWord(aCurrentWords, "Z", "Z" & _sVTempZ)
                    GCode.SortWords(aCurrentWords)
                    AddToStringArray(GenLines, GCode.LineBuilder(aCurrentWords))
                End If
            Else
                ' Lines above Z 0 keep their original words.
                AddToStringArray(GenLines, sOriginal)
            End If
        Else
            AddToStringArray(GenLines, sOriginal)
        End If
    End Sub

    ''' <summary>
    ''' Finds the four grid corners around the point and interpolates along Y on the left and on the
    ''' right column. It then interpolates along X between those two results and offsets the result
    ''' by the programmed depth. Each step is written as a variable assignment, so the controller
    ''' does the arithmetic on the probed variables. With a depth of -0.1 the last line ends in " -
    ''' 0.1000".
    ''' </summary>
    Private Overloads Function GenBilinear(ByRef GenLines() As String, Point As Point3D, dZPos As Double) As Point3DCNC
        Dim p3dcStep1 As Point3DCNC = Point.ToPoint3DCNC

        Dim p3dcStep2 As Point3DCNC = InterpolateY(FindBLPoint(p3dcStep1), FindTLPoint(p3dcStep1), p3dcStep1)
        Dim p3dcStep3 As Point3DCNC = InterpolateY(FindBRPoint(p3dcStep1), FindTRPoint(p3dcStep1), p3dcStep1)

        AddToStringArray(GenLines, _sVTemp1 & " = " & p3dcStep2.Z)
        AddToStringArray(GenLines, _sVTemp2 & " = " & p3dcStep3.Z)
        ' Referring to the edge results by variable keeps the final expression short instead of
        ' nesting both brackets inside it.
        p3dcStep2.Z = _sVTemp1
        p3dcStep3.Z = _sVTemp2

        Dim p3dcStep4 As Point3DCNC = InterpolateX(p3dcStep2, p3dcStep3, p3dcStep1)
        p3dcStep1.Z = p3dcStep4.Z

        AddToStringArray(GenLines, _sVTempZ & " = " & p3dcStep1.Z & IIf(dZPos < 0, " - ", " + ") & d2s(Math.Abs(dZPos)))

        Return p3dcStep1
    End Function

    Private Function FindTRPoint(PointToFind As Point3DCNC) As Point3DCNC
        Return FindPoint(PointToFind, False, True)
    End Function

    Private Function FindTLPoint(PointToFind As Point3DCNC) As Point3DCNC
        Return FindPoint(PointToFind, True, True)
    End Function

    Private Function FindBRPoint(PointToFind As Point3DCNC) As Point3DCNC
        Return FindPoint(PointToFind, False, False)
    End Function

    Private Function FindBLPoint(PointToFind As Point3DCNC) As Point3DCNC
        Return FindPoint(PointToFind, True, False)
    End Function

    ''' <summary>
    ''' Finds the specified point of the surrounding points
    ''' </summary>
    ''' <param name="PointToFind">The point for which we are looking surrounding points</param>
    ''' <param name="IsLeft">Which column? True if left, False if right</param>
    ''' <param name="IsTop">Which Row? True if top, False if bottom</param>
    Private Function FindPoint(PointToFind As Point3DCNC, IsLeft As Boolean, IsTop As Boolean) As Point3DCNC
        ' Outside the rectangle, all four corners are the nearest grid point, so the
        ' interpolations collapse to that one height. Inside, the search starts from the nearest
        ' column and row and moves one step towards the requested side.
        Dim p2dToFind As Point2D = PointToFind.ToPoint2d
        Dim p3dcNearest As Point3DCNC = NearestPoint(p2dToFind)
        Dim bIsOutside As Boolean = (Not IsPointInside(p2dToFind))
        If bIsOutside Then Return p3dcNearest
        Dim iCol As Integer = NearestColumn(p2dToFind)
        Dim iRow As Integer = NearestRow(p2dToFind)
        ' True when the position is at or right of the nearest column. With columns at X 0, 10,
        ' 20, a position at X 13 has nearest column 1, so the left corner stays in column 1 and
        ' the right corner moves to column 2.
        Dim bchkLeft As Boolean = IsToLeft(p3dcNearest, p2dToFind)
        Dim bchkTop As Boolean = IsToTop(p3dcNearest, p2dToFind)
        If bchkLeft And Not IsLeft Then
            'NearestCol should be incremented
            iCol += 1
        ElseIf Not bchkLeft And IsLeft Then
            'NearestCol should be decremented
            iCol -= 1
        End If

        ' Rows grow with Y. A position below its nearest row makes bchkTop true, so the bottom
        ' corner is found one row lower.
        If bchkTop And Not IsTop Then
            'NearestRow should be decremented
            iRow -= 1
        ElseIf Not bchkTop And IsTop Then
            'NearestRow should be incremented
            iRow += 1
        End If

        ' On the outer edges the step can leave the grid, for example to the right of the last
        ' column. The nearest point is then used, and both corners come out equal.
        If iRow >= 0 And iRow <= MaxY And iCol >= 0 And iCol <= MaxX Then
            Return aPoints(iCol, iRow)
        Else
            Return p3dcNearest
        End If
    End Function

    Private Function IsPointInside(Point As Point2D) As Boolean
        Return IsBetween(dX, dX + dW, Point.X) And IsBetween(dY, dY + dH, Point.Y)
    End Function

    Private Function IsToLeft(Nearest As Point3DCNC, Original As Point2D) As Boolean
        Dim dVal As Double? = Original.X - Nearest.X
        Return dVal >= 0
    End Function

    Private Function IsToTop(Nearest As Point3DCNC, Original As Point2D) As Boolean
        Dim dVal As Double? = Original.Y - Nearest.Y
        Return dVal < 0
    End Function

    ''' <summary>
    ''' Only row 0 is scanned, since every column shares one X. The "&lt;=" keeps the later column
    ''' on a tie, so X 15 between columns at 10 and 20 gives column 2.
    ''' </summary>
    Private Function NearestColumn(Point As Point2D) As Integer
        Dim dMinDist As Double = Math.Abs(Point.X.Value - aPoints(0, 0).X.Value)
        Dim iCol As Integer = 0
        For iC As Integer = 1 To MaxX
            If Math.Abs(Point.X.Value - aPoints(iC, 0).X.Value) <= dMinDist Then
                dMinDist = Math.Abs(Point.X.Value - aPoints(iC, 0).X.Value)
                iCol = iC
            End If
        Next
        Return iCol
    End Function

    ''' <summary>
    ''' Scans column 0 in the same way. A tie also goes to the higher row.
    ''' </summary>
    Private Function NearestRow(Point As Point2D) As Integer
        Dim dMinDist As Double = Math.Abs(Point.Y.Value - aPoints(0, 0).Y.Value)
        Dim iRow As Integer = 0
        For iR As Integer = 1 To MaxY
            If Math.Abs(Point.Y.Value - aPoints(0, iR).Y.Value) <= dMinDist Then
                dMinDist = Math.Abs(Point.Y.Value - aPoints(0, iR).Y.Value)
                iRow = iR
            End If
        Next
        Return iRow
    End Function

    Private Function NearestPoint(Point As Point2D) As Point3DCNC
        Dim iCol As Integer = NearestColumn(Point)
        Dim iRow As Integer = NearestRow(Point)
        Return aPoints(iCol, iRow)
    End Function

    ''' <summary>
    ''' Gives 0.001 only when the two coordinates are equal, and 0 otherwise. It is added to the
    ''' upper coordinate so the denominator in the interpolators never becomes zero.
    ''' </summary>
    Private Function DivZeroTest(Double2 As Double, Double1 As Double) As Double
        Return IIf(Double2 - Double1 = 0, 0.001, 0.0)
    End Function

    ''' <summary>
    ''' Builds the text of a linear blend, which equals P1 + t*(P2 - P1). With t 0.3 and corners
    ''' #500 and #505 it gives "[#500 + 0.30000 * #505 - 0.30000 * #500]".
    ''' </summary>
    Private Function SubInterpolate(Inner As Double, Point1 As Point3DCNC, Point2 As Point3DCNC) As String
        'Interpolate the value
        'X=P<1>+<inner>*P<2>-<inner>*P<1>
        Return "[" & Point1.Z & " + " & d2s(Inner, 5) & " * " & Point2.Z & " - " & d2s(Inner, 5) & " * " & Point1.Z & "]"
    End Function

    Private Function InterpolateX(Point1 As Point3DCNC, Point2 As Point3DCNC, IntPoint As Point3DCNC) As Point3DCNC
        Dim p3dRet As New Point3DCNC(IntPoint.X, Point1.Y, "null")
        ' Equal corners, as happens at the grid edges or outside it, just pass that corner's Z
        ' through.
        If Point1.Equals(Point2) Then
            p3dRet.Z = Point1.Z
        Else
            'Given the two points and the intermediate point
            'Work out where in-between the points the intermediate is (0 when Z = Point1.X 1 when Z = Point2.X)
            Dim dOuter As Double? = (IntPoint.X - Point1.X)
            Dim dDiv As Double = DivZeroTest(Point2.X, Point1.X)
            Dim dSum As Double? = Point2.X + dDiv
            Dim dNewOuter As Double? = dSum - Point1.X
            Dim dInner As Double? = dOuter / dNewOuter
            Dim dCoeff As Double = dInner

            'Interpolate the value
            'X=P<1>+<inner>*P<2>-<inner>*P<1>
            p3dRet.Z = SubInterpolate(dCoeff, Point1, Point2)
        End If
        Return p3dRet
    End Function

    Private Function InterpolateY(Point1 As Point3DCNC, Point2 As Point3DCNC, IntPoint As Point3DCNC) As Point3DCNC
        Dim p3dRet As New Point3DCNC(Point1.X, IntPoint.Y, "null")
        If Point1.Equals(Point2) Then
            p3dRet.Z = Point1.Z
        Else
            'Given the two points and the intermediate point
            'Work out where in-between the points the intermediate is (0 when Z = Point1.Y 1 when Z = Point2.Y)
            Dim dOuter As Double? = (IntPoint.Y - Point1.Y)
            Dim dDiv As Double = DivZeroTest(Point2.Y, Point1.Y)
            Dim dSum As Double? = Point2.Y + dDiv
            Dim dNewOuter As Double? = dSum - Point1.Y
            Dim dInner As Double? = dOuter / dNewOuter
            Dim dCoeff As Double = dInner

            'Interpolate the value
            'Y=P<1>+<inner>*P<2>-<inner>*P<1>
            p3dRet.Z = SubInterpolate(dCoeff, Point1, Point2)
        End If
        Return p3dRet
    End Function

    ''' <summary>
    ''' Returns the end point when it is within reach. Otherwise it returns the point one segment
    ''' length along the XY line, with Z taken from the end point. From (0,0) towards (12,0) with
    ''' length 5, the fraction is 5/12 and the result is (5,0).
    ''' </summary>
    Private Function ReduceSegmentLine(p3dStart As Point3D, p3dEnd As Point3D, dSegmentLength As Double) As Point3D
        'Reduces the segment length to the given length if it is longer
        Dim dLength As Double = p3dStart.DistanceXY(p3dEnd)
        Dim p3dNew As New Point3D(p3dEnd)

        If dLength > dSegmentLength Then
            Dim dProp As Double = (1 / (dLength / dSegmentLength))
            p3dNew.X = p3dStart.X + (dProp * (p3dEnd.X - p3dStart.X))
            p3dNew.Y = p3dStart.Y + (dProp * (p3dEnd.Y - p3dStart.Y))
        End If

        Return p3dNew
    End Function

End Class
