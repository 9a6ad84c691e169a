''' <summary>
''' Reads the text file named by the first argument and joins its lines with CRLF into a DataHandle,
''' then prints each key followed by one tuple per line of that key's block. The tuple number keeps
''' counting across all blocks instead of restarting per key, so the lines of all blocks are
''' numbered 1, 2, 3 and so on in order. Keys beginning with "A_" produce set tuples, and every
''' other key produces check tuples.
''' </summary>
Module Example
    Sub Main(args As String())
        Dim data As New DataHandle(String.Join(vbCrLf, IO.File.ReadAllLines(args(0))))
        Dim number As Integer = 0
        For Each key In data.getListKey()
            Console.WriteLine(key)
            For Each line In data.getValueOfKey(key)
                number += 1
                If key.StartsWith("A_") Then
                    Console.WriteLine(New setFunctionFormula(line).generateTuple(number, "set"))
                Else
                    Console.WriteLine(New CheckFunctionFormula(line).generateTuple(number, "check"))
                End If
            Next
        Next
    End Sub
End Module
