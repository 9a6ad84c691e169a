Imports Xunit

Public Class DataHandleTests
    ''' <summary>
    ''' Holds two blocks, and each "-name:" header line opens a block that runs until the next
    ''' header.
    ''' </summary>
    Private ReadOnly data As New DataHandle("-A_1:" & vbCrLf & "A_Speed = A_Target" & vbCrLf & "-ER_2:" & vbCrLf & "A_Speed <= A_Max" & vbCrLf & "A_Max > A_Min")

    <Fact>
    Public Sub ListKeyGivesOneCleanedKeyPerBlock()
        ' Keys come back in file order with the leading dash and the trailing colon removed.
        Assert.Equal({"A_1", "ER_2"}, data.getListKey())
    End Sub

    <Fact>
    Public Sub ValueOfKeyGivesTheLinesOfThatBlock()
        ' Only the lines under the ER_2 header are returned, without the header itself.
        Assert.Equal({"A_Speed <= A_Max", "A_Max > A_Min"}, data.getValueOfKey("ER_2"))
    End Sub

    <Fact>
    Public Sub LinesBeforeTheFirstBlockAreSkipped()
        ' The blank line and "Steps" come before any header, so they belong to no key.
        Dim titled As New DataHandle(vbCrLf & "Steps" & vbCrLf & "-A_1:" & vbCrLf & "A_Speed = A_Target")
        Assert.Equal({"A_1"}, titled.getListKey())
        Assert.Equal({"A_Speed = A_Target"}, titled.getValueOfKey("A_1"))
    End Sub
End Class

Public Class SetParameterTests
    <Fact>
    Public Sub StringRegexGivesFirstMatchElseCanNotFind()
        Dim line As New SetParameter("A_Speed = A_Target * 3")
        Assert.Equal("A_Speed", line.getStringRegex("[A-Z]_\w+"))
        ' When nothing matches, a fixed sentinel text is returned instead of an empty string.
        Assert.Equal("Can not find", line.getStringRegex("<"))
    End Sub

    <Fact>
    Public Sub LabelAndFormulaAreSplitAtTheOperator()
        Dim line As New SetParameter("A_Speed != A_Target")
        Assert.Equal("A_Speed", line.getLabelSet())
        ' The label has no surrounding space, while the formula keeps the space that follows the
        ' operator.
        Assert.Equal(" A_Target", line.getFormula())
    End Sub

    <Fact>
    Public Sub LineWithoutOperatorGivesCanNotGet()
        Dim line As New SetParameter("A_Speed A_Target")
        ' Without a comparison operator, both parts fall back to the same sentinel.
        Assert.Equal("Can not get", line.getLabelSet())
        Assert.Equal("Can not get", line.getFormula())
    End Sub
End Class

Public Class TupleTests
    <Fact>
    Public Sub SetTupleWritesResolutionAsNumberAndLeavesItOutOfNames()
        ' Aufloesung_Drehzahl becomes 0.02 inside the formula and is left out of the trailing name
        ' list.
        Assert.Equal("(1, 'set', 'A_Speed', ' A_Target * 0.02', [], ['A_Target'])",
                     New setFunctionFormula("A_Speed = A_Target * Aufloesung_Drehzahl").generateTuple(1, "set"))
    End Sub

    <Fact>
    Public Sub CheckTupleKeepsTheWholeLineAsFormula()
        ' A check tuple has no label field, and it lists every name in order of appearance.
        Assert.Equal("(2, 'check', 'A_Speed <= A_Max * 0.02', [], ['A_Speed', 'A_Max'])",
                     New CheckFunctionFormula("A_Speed <= A_Max * Aufloesung_Drehzahl").generateTuple(2, "check"))
    End Sub
End Class
