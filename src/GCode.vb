''' <summary>
''' Splits single G-code lines into word arrays, edits and reorders those arrays, and joins them
''' back into text; every method is shared. LineBreaker calls WordFromLine repeatedly, and each call
''' takes one word off the front of the text it gets ByRef and writes the rest back. WordFromLine
''' calls ExpressionFromLine for an address value, and LineBuilder turns such an array back into a
''' line. Parse problems come back as words beginning with "** ".
''' </summary>
Public Class GCode

    Public Shared Function GCodeCheck(ByVal Commands As String) As Boolean

        Dim asWords() As String = Commands.ToUpper.Split(",")
        Dim bOK As Boolean = True
        For Each sWord As String In asWords
            ' Only words starting with G or M are checked and other words pass, so "G1,X5,M3"
            ' gives True while "G2" or "M30" gives False; an empty input gives True.
            Select Case Left(sWord, 1)
                Case "G"
                    ' The "@" around each code makes the match exact, so "G" or "G9" is not found
                    ' inside "@G90@".
                    If InStr("@G0@G00@G1@G01@G4@G04@G21@G83@G90@", "@" & sWord & "@") = 0 Then bOK = False
                Case "M"
                    If InStr("@M2@M02@M3@M03@M5@M05@M6@M06@", "@" & sWord & "@") = 0 Then bOK = False
            End Select
        Next
        GCodeCheck = bOK

    End Function

    Public Shared Function LineBreaker(ByVal Line As String) As String()
        Dim sLine As String
        Dim sResult As String

        ' Tabs become spaces because Trim strips only spaces.
        sLine = Trim(Replace(Line, vbTab, " "))
        sResult = ""
        ' Every branch of WordFromLine consumes text or clears it, so the loop ends; an empty line
        ' still runs once and yields one empty word.
        Do
            sResult = IIf(sResult = "", "", sResult & "@") & WordFromLine(sLine)
        Loop Until sLine = ""
        LineBreaker = sResult.Split("@")

    End Function

    ''' <summary>
    ''' Returns the first word of Line and writes the trimmed remainder back, so "G01 X5" gives
    ''' "G01" and leaves "X5"; the first character decides the kind of word.
    ''' </summary>
    Public Shared Function WordFromLine(ByRef Line As String) As String
        Dim iP As Integer = 0
        Dim sLine As String
        Dim sResult As String

        WordFromLine = ""
        sResult = ""
        sLine = Trim(Line)
        If sLine = "" Then
            sResult = ""
        ElseIf Left(sLine, 1) = "#" Then
            ' An assignment takes the whole rest of the line unparsed after "=", so "#3 = [#1*2]
            ' X5" gives "#3=[#1*2] X5" and nothing remains.
            sResult = Left(sLine, 1)
            sLine = Trim(Mid(sLine, 2))
            Do While IsNumeric(Left(sLine, 1))
                sResult = sResult & Left(sLine, 1)
                sLine = Mid(sLine, 2)
            Loop
            sLine = Trim(sLine)
            If Left(sLine, 1) = "=" Then
                sResult = sResult & "="
                sLine = Trim(Mid(sLine, 2))
                sResult = sResult & sLine
                sLine = ""
            Else
                sResult = "** Word error: '=' not found."
                sLine = ""
            End If
        ElseIf Left(sLine, 1) = "(" Then
            '   Comment
            iP = InStr(sLine, ")")
            If iP = 0 Then
                sResult = "** Word error: ')' not found."
                sLine = ""
            Else
                ' The comment keeps its parentheses, and the first ")" ends it because nesting is
                ' not tracked.
                sResult = Left(sLine, iP)
                sLine = Mid(sLine, iP + 1)
                ' A comment opening with "(-" becomes an empty word, while the text after ")" is
                ' still parsed.
                If Left(sResult, 2) = "(-" Then
                    sResult = ""
                End If
            End If

        ElseIf InStr("ABCDFHIJKLPQRSTXYZ", Left(sLine, 1).ToUpper) > 0 Then
            ' "x -1.5" gives "X-1.5". G, M and N are not in this list and fall to later branches,
            ' while letters such as E or O reach the error branch.
            sResult = Left(sLine, 1).ToUpper
            sLine = Trim(Mid(sLine, 2))
            sResult = sResult & ExpressionFromLine(sLine)
        ElseIf InStr("GM", Left(sLine, 1).ToUpper) > 0 Then
            sResult = Left(sLine, 1).ToUpper
            sLine = Trim(Mid(sLine, 2))
            ' Only digits follow, so "G1.5" gives "G1" and leaves ".5", which then starts an error
            ' word.
            Do While IsNumeric(Left(sLine, 1))
                sResult = sResult & Left(sLine, 1)
                sLine = Mid(sLine, 2)
            Loop
        ElseIf Left(sLine, 1).ToUpper = "N" Then
            sResult = "** Sorszám"
            sLine = ""
        Else
            sResult = "** Word error: WTF?!"
            sLine = ""
        End If
        Line = Trim(sLine)
        WordFromLine = sResult

    End Function

    ''' <summary>
    ''' Reads one value from the start of Line and writes the trimmed remainder back: a "#"
    ''' reference, a number, a negated value or a bracketed expression.
    ''' </summary>
    Public Shared Function ExpressionFromLine(ByRef Line As String) As String
        Dim iChar As Integer = 1
        Dim sWord As String
        Dim sLine As String
        Dim sResult As String
        Dim iBraces, iDecimals As Integer

        ExpressionFromLine = ""
        sResult = ""
        sLine = Trim(Line)
        sWord = ""
        iBraces = 0
        iDecimals = 0
        If sLine = "" Then
            sResult = ""
        ElseIf Left(sLine, 1) = "#" Then
            sResult = Left(sLine, 1)
            sLine = Trim(Mid(sLine, 2))
            Do While IsNumeric(Left(sLine, 1))
                sResult = sResult & Left(sLine, 1)
                sLine = Mid(sLine, 2)
            Loop
        ElseIf IsNumeric(Left(sLine, 1)) Then
            ' "12.5Y3" gives "12.5" and leaves "Y3"; a second point, as in "1.2.3", gives an error
            ' and drops the line.
            Do While IsNumeric(Left(sLine, 1)) Or (Left(sLine, 1) = ".")
                If Left(sLine, 1) = "." Then
                    iDecimals += 1
                    If iDecimals > 1 Then
                        sResult = "** Expression error: decimals"
                        sLine = ""
                        Exit Do
                    End If
                End If
                sResult = sResult & Left(sLine, 1)
                sLine = Mid(sLine, 2)
            Loop
        ElseIf Left(sLine, 1) = "-" Then
            sLine = Mid(sLine, 2)
            ' The recursive call updates sLine through ByRef, so "- 5 X1" gives "-5" and leaves
            ' "X1".
            sResult = "-" & ExpressionFromLine(sLine)
        ElseIf Left(sLine, 1) = "." Then
            ' A leading point gets a "0" in front, so ".25" gives "0.25"; that point is still
            ' counted, so ".2.5" is an error.
            sResult = "0"
            Do While IsNumeric(Left(sLine, 1)) Or (Left(sLine, 1) = ".")
                If Left(sLine, 1) = "." Then
                    iDecimals += 1
                    If iDecimals > 1 Then
                        sResult = "** Expression error: decimals"
                        sLine = ""
                        Exit Do
                    End If
                End If
                sResult = sResult & Left(sLine, 1)
                sLine = Mid(sLine, 2)
            Loop
        ElseIf Left(sLine, 1) = "[" Then
            ' This scans until the brackets balance and drops spaces, so "[1 + #2] X3" gives
            ' "[1+#2]" and leaves "X3". A missing "]" gives an error word and clears the line.
            Do
                If Mid(sLine, iChar, 1) = "[" Then
                    iBraces += 1
                ElseIf Mid(sLine, iChar, 1) = "]" Then
                    iBraces -= 1
                End If
                If Not Mid(sLine, iChar, 1) = " " Then sWord = sWord & Mid(sLine, iChar, 1)
                iChar += 1
            Loop Until iBraces = 0 Or iChar > Len(sLine)
            If iBraces = 0 Then
                sResult = sWord
                sLine = Mid(sLine, iChar)
            Else
                sResult = "** Expression error: ']' not found."
                sLine = ""
            End If
        Else
            '   Unknown value for a parameter: error
            sResult = "** Expression error: WTF?!"
            sLine = ""
        End If
        Line = Trim(sLine)
        ExpressionFromLine = sResult

    End Function

    ''' <summary>
    ''' Joins the words with single spaces and skips empty ones, so {"G1", "", "X5"} gives "G1 X5".
    ''' </summary>
    Public Shared Function LineBuilder(ByVal asLine() As String) As String
        Dim sResult As String

        sResult = ""
        For Each sWord As String In asLine
            If sWord <> "" Then
                sResult = sResult & IIf(sResult = "", "", " ") & sWord
            End If
        Next
        LineBuilder = sResult

    End Function

    ''' <summary>
    ''' Matches by first letter, ignoring case, so "X10" and "x" both target the X word.
    ''' </summary>
    Public Shared Sub SetWord(ByRef asWords() As String, ByVal sParamToChange As String, ByVal sNewWord As String)
        Dim iParamIndex As Integer = -1
        '   Check if the wanted parameter is present.
        sParamToChange = Left(sParamToChange, 1)
        For i As Integer = 0 To UBound(asWords)
            ' The loop does not stop at a match, so if two G words are present only the last one
            ' is replaced.
            If sParamToChange.ToUpper = Left(asWords(i), 1).ToUpper Then iParamIndex = i
        Next
        If iParamIndex < 0 Then
            '   Not present, add the word to the end of the array
            Utils.AddToStringArray(asWords, sNewWord)
        Else
            asWords(iParamIndex) = sNewWord
        End If

    End Sub

    ''' <summary>
    ''' Reorders the words by the letter order in sOrder, so "X5 F100 G1 Y2" becomes "G1 X5 Y2
    ''' F100".
    ''' </summary>
    Public Shared Sub SortWords(ByRef asWords() As String)
        Dim iP As Integer
        Dim asLine() As String
        Dim sList As String
        Dim sOrder As String
        Dim sWord As String
        Dim I As Integer

        '   There is no need to sort if there is only one parameter.
        If UBound(asWords) < 1 Then Exit Sub

        ReDim asLine(-1)
        ' "#" or "(" words and letters missing here, such as D, K or L, are kept after the sorted
        ' words in their original order.
        sOrder = "GMXYZABCIJQRPHFST"
        sList = ""
        ' An empty word stands as a space, so each letter's place in sList stays its word's index.
        For Each sWord In asWords
            sList = sList & IIf(sWord = "", " ", Left(sWord, 1).ToUpper)
        Next
        ' InStr finds only the first word for each letter, so "X1 G90 G1" becomes "G90 X1 G1",
        ' with the second G word among the leftovers.
        For I = 1 To Len(sOrder)
            '   Get the index of the current parameter
            iP = InStr(sList, Mid(sOrder, I, 1))
            '   If found...
            If iP > 0 Then
                '   ..store the corresponding word
                Utils.AddToStringArray(asLine, asWords(iP - 1))
                '   .. and delete it from the original array
                asWords(iP - 1) = ""
            End If
        Next
        For Each sWord In asWords
            '   Add the leftover words to the end of the line (empty ones ignored).
            If sWord <> "" Then Utils.AddToStringArray(asLine, sWord)
        Next
        asWords = asLine

    End Sub

    ''' <summary>
    ''' Returns the value of the last word starting with sToFind, or Nothing when none does; Val
    ''' reads "X12.5" as 12.5 with "." in any culture, and "X[1+2]" as 0.
    ''' </summary>
    Public Shared Function DoubleFromWords(ByVal asWords() As String, ByVal sToFind As String) As Double?
        Dim vbResult As Double? = Nothing

        sToFind = Left(sToFind, 1).ToUpper
        For Each sWord As String In asWords
            If Left(sWord, 1).ToUpper = sToFind Then vbResult = Val(Mid(sWord, 2))
        Next
        DoubleFromWords = vbResult

    End Function

End Class
