''' <summary>
''' The reversible pair that keeps a value in the registry unreadable at a glance. The output
''' starts with a letter, so it is never numeric.
''' </summary>
Module codedecode
    Friend Function Encrypt(ByVal value As String) As String
        Dim result As New System.Text.StringBuilder("X")
        For Each c As Char In value
            result.Append(Hex(AscW(c)).PadLeft(4, "0"c))
        Next
        Return result.ToString
    End Function

    Friend Function Decrypt(ByVal value As String) As String
        Dim result As New System.Text.StringBuilder
        For i As Integer = 1 To value.Length - 4 Step 4
            result.Append(ChrW(CInt("&H" & value.Substring(i, 4))))
        Next
        Return result.ToString
    End Function
End Module
