''' <summary>
''' Checks how GCode splits a line into words, reports bad words in place, orders, edits and reads
''' words, and which comma-joined word lists it accepts.
''' </summary>
Public Class GCodeTests

    <Fact>
    Public Sub LineIsNormalised()
        ' Case, tabs and spaces inside a word are folded, .25 gains its leading zero, and a
        ' comment opening with a minus is dropped while a plain one is kept.
        Assert.Equal("G1 X0.25 Y-1.5 (keep)", GCode.LineBuilder(GCode.LineBreaker(vbTab & "g 1 x .25 y -1.5 (keep) (-drop)")))
        ' A parameter assignment takes the rest of the line as one word, with the spaces around
        ' '=' removed.
        Assert.Equal({"#1=2 X3"}, GCode.LineBreaker("#1 = 2 X3"))
    End Sub

    <Fact>
    Public Sub BadWordsBecomeErrorWords()
        ' A bad word keeps its letter and carries the error text as its value, and nothing after
        ' it on the line survives.
        Assert.Equal({"G1", "X** Expression error: decimals"}, GCode.LineBreaker("G1 X1.2.3 Y4"))
        Assert.Equal({"G1", "** Word error: ')' not found."}, GCode.LineBreaker("G1 (open X1"))
        Assert.Equal({"** Word error: '=' not found."}, GCode.LineBreaker("#1 2"))
        Assert.Equal({"G1", "X** Expression error: ']' not found."}, GCode.LineBreaker("G1 X[1+[2] Y4"))
    End Sub

    <Fact>
    Public Sub SortWordsKeepsLetterOrderThenLeftovers()
        Dim asWords() As String = {"X1", "#5", "F100", "X2", "G1"}
        GCode.SortWords(asWords)
        ' G, X and F take a fixed letter order, and the second X and the parameter word trail in
        ' their input order.
        Assert.Equal({"G1", "X1", "F100", "#5", "X2"}, asWords)
    End Sub

    <Fact>
    Public Sub SetWordReplacesLastMatchOrAppends()
        Dim asWords() As String = {"G1", "x1", "X2"}
        GCode.SetWord(asWords, "X", "X9")
        GCode.SetWord(asWords, "Z", "Z#3")
        Assert.Equal({"G1", "x1", "X9", "Z#3"}, asWords)
    End Sub

    <Fact>
    Public Sub DoubleFromWordsTakesLastOrNothing()
        Assert.Equal(2.5, GCode.DoubleFromWords({"X1", "x2.5"}, "X"))
        Assert.Equal(0.0, GCode.DoubleFromWords({"X[1+2]"}, "X"))
        Assert.Null(GCode.DoubleFromWords({"G1"}, "Y"))
    End Sub

    <Fact>
    Public Sub GCodeCheckAcceptsOnlyListedWords()
        Assert.True(GCode.GCodeCheck("g01,X5,M3,#1=2"))
        Assert.False(GCode.GCodeCheck("G2,X5"))
        Assert.False(GCode.GCodeCheck("G80"))
        Assert.False(GCode.GCodeCheck("G10"))
    End Sub

End Class
