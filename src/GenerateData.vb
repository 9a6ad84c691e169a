' Parses multi-line text into blocks headed by ER_ or A_ lines, and turns single condition strings
' into tuple-like text. DataHandle keeps the raw text and re-parses it on every query to give
' block keys and block lines. SetParameter cuts a condition at its first comparison operator into
' a label and a formula. setFunctionFormula and CheckFunctionFormula combine a number, an
' operation, a formula and the underscore-joined names found in it into one bracketed string. In
' both of these, Aufloesung_Drehzahl is replaced by 0.02 in the formula text and left out of the
' name list.
Imports System.Text.RegularExpressions

Public Class DataHandle
    Private inputData As String
    Public Sub New(ByVal value As String)
        inputData = value
    End Sub
    ''' <summary>
    ''' The map is rebuilt from inputData on every call, so nothing is cached between queries.
    ''' Before the test, each line loses its line feeds, its colons and its leading dashes, so
    ''' "--ER_1:" becomes the key "ER_1".
    ''' </summary>
    Private Function convertStringToDict() As Dictionary(Of String, List(Of String))
        Dim convert As String() = inputData.Split(vbCrLf)
        Dim dictString As New Dictionary(Of String, List(Of String))
        Dim valueList As List(Of String)
        Dim key As String
        For Each element In convert
            Dim nameLabel As String = element.Replace(vbLf, "").Replace(":", "").TrimStart("-")
            ' Any line containing ER_ or A_ plus a digit opens a new block keyed by its cleaned
            ' text. A repeated key makes Dictionary.Add throw. Lines before the first block are
            ' skipped.
            If Regex.IsMatch(nameLabel, "ER_\d|A_\d") Then
                valueList = New List(Of String)
                dictString.Add(nameLabel, valueList)
                key = nameLabel
            ElseIf key IsNot Nothing Then
                ' Every non-key line, empty lines included, is added to the block opened most
                ' recently.
                valueList.Add(nameLabel)
                dictString(key) = valueList
            End If
        Next
        Return dictString
    End Function
    ''' <summary>
    ''' A key that is absent from the fresh parse raises KeyNotFoundException, and keys must be
    ''' passed in their cleaned form.
    ''' </summary>
    Public Function getValueOfKey(ByVal key As String) As List(Of String)
        Return convertStringToDict()(key)
    End Function
    Public Function getListKey() As List(Of String)
        Dim listKey As New List(Of String)
        For Each element In convertStringToDict.Keys
            listKey.Add(element)
        Next
        Return listKey
    End Function
End Class
Public Class SetParameter
    Private sValue As String
    Public Sub New(ByVal value As String)
        sValue = value
    End Sub
    ''' <summary>
    ''' Returns the first match of strRegex in the stored text, or the marker "Can not find" when
    ''' there is none; getLabelSet and getFormula use this to choose the operator to split on.
    ''' </summary>
    Public Function getStringRegex(strRegex As String) As String
        Dim expression = New Regex(strRegex)
        Dim match = expression.Match(sValue)
        If (match.Success) Then
            Return match.Value
        End If
        Return "Can not find"
    End Function
    Public Function getLabelSet() As String
        ' Alternatives are tried left to right, so "<" wins over "<=". Split then cuts at the whole
        ' match, so "!=" leaves no "=" in the formula.
        Dim operation As String = "<|<=|>|>=|!=|==|="
        If Regex.IsMatch(sValue, operation) Then
            Dim strArray As String() = sValue.Split(getStringRegex(operation))
            ' For "X_Y > 3*K_L", the split at ">" gives "X_Y " and " 3*K_L", so the label is
            ' "X_Y".
            Return strArray(0).Replace(" ", "")
        End If
        Return "Can not get"
    End Function
    Public Function getFormula() As String
        Dim operation As String = "<|<=|>|>=|!=|==|="
        Dim formula As String = Nothing
        If Regex.IsMatch(sValue, operation) Then
            Dim strArray As String() = sValue.Split(getStringRegex(operation))
            ' The pieces after the first are joined with nothing between them, so "X_Y > 3*K_L"
            ' gives the formula " 3*K_L" with its leading space kept.
            For index = 1 To UBound(strArray)
                formula = formula & strArray(index)
            Next
            Return formula
        End If
        Return "Can not get"

    End Function

End Class
Public Class setFunctionFormula
    Private sValue As String
    Public Sub New(ByVal value As String)
        sValue = value
    End Sub
    ''' <summary>
    ''' The result is the number, then the quoted operation, label and formula, then an empty list,
    ''' then the quoted names. The number becomes text through concatenation, which uses the current
    ''' culture.
    ''' </summary>
    Public Function generateTuple(ByVal number As Double, ByVal operation As String) As String
        Dim parameter = New SetParameter(sValue)
        Dim tuple As String = "(" & number & ", '" & operation & "', '" & parameter.getLabelSet & "', '" & parameter.getFormula.Replace("Aufloesung_Drehzahl", "0.02") & "', [], " & convertListLabelToString() & ")"
        Return tuple

    End Function
    Public Function getListLabelOfFormula() As List(Of String)
        Dim parameter = New SetParameter(sValue)
        Dim listLabel As New List(Of String)
        ' Matches letter runs joined by underscores, with asterisks allowed in the last run, so
        ' "Motor_Speed / 2" yields Motor_Speed.
        Dim label As String = "(([a-zA-Z]+)_)+[a-zA-Z\*]+"
        Dim mc As MatchCollection
        If Regex.IsMatch(parameter.getFormula, label) Then
            mc = Regex.Matches(parameter.getFormula, label)

        End If
        Dim mcArray As ArrayList = New ArrayList(mc)
        For Each item As Match In mcArray
            listLabel.Add(item.ToString)
        Next
        ' List.Remove drops only the first occurrence, and convertListLabelToString skips any
        ' later ones.
        listLabel.Remove("Aufloesung_Drehzahl")
        Return listLabel
    End Function
    Public Function convertListLabelToString() As String
        Dim result As String
        For Each item As String In getListLabelOfFormula()
            If Not item = "Aufloesung_Drehzahl" Then
                result = result & "'" & item & "', "
            End If
        Next
        ' The two characters cut off are the trailing comma and space, which gives for example
        ' ['Motor_Speed'].
        Return "[" & result.Substring(0, result.Length - 2) & "]"
    End Function
End Class
Public Class CheckFunctionFormula
    Private sValue As String
    Public Sub New(ByVal value As String)
        sValue = value
    End Sub
    Public Function getListLabel() As List(Of String)
        Dim listLabel As New List(Of String)
        ' The first alternative catches a standalone underscore-led run such as _Speed. At a
        ' letter only the second alternative can match, so whole names such as Motor_Speed are
        ' taken in one piece.
        Dim label As String = "((_[a-zA-Z*]+))+|[a-zA-Z]+((_[a-zA-Z*]+))+"
        Dim mc As MatchCollection
        If Regex.IsMatch(sValue, label) Then
            mc = Regex.Matches(sValue, label)

        End If
        Dim mcArray As ArrayList = New ArrayList(mc)
        For Each item As Match In mcArray
            listLabel.Add(item.ToString)
        Next
        listLabel.Remove("Aufloesung_Drehzahl")
        Return listLabel
    End Function
    Public Function convertListLabelToString() As String
        Dim result As String
        For Each item As String In getListLabel()
            If Not item = "Aufloesung_Drehzahl" Then
                result = result & "'" & item & "', "
            End If
        Next
        Return "[" & result.Substring(0, result.Length - 2) & "]"
    End Function
    Public Function generateTuple(ByVal number As Double, ByVal operation As String) As String
        ' Unlike setFunctionFormula, this uses the whole stored text as the formula, with no label
        ' split and no operator removed.
        Dim tuple As String = "(" & number & ", '" & operation & "', '" & sValue.Replace("Aufloesung_Drehzahl", "0.02") & "', [], " & convertListLabelToString() & ")"
        Return tuple

    End Function
End Class
