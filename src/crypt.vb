''' <summary>
''' Transforms a string by XORing each character code with a byte from a small linear congruential
''' generator whose seed comes from the password's length and characters, so one password always
''' gives the same byte sequence.
''' </summary>
Module crypt
	Private rnd_seed As Long

	Function RndCrypt(ByVal Str As String, ByVal Password As String) As String
		Dim n, PwdLen, StrLen, PwdVal As Long

		Randomize(Len(Password)) 'make Random-Sequence depending on length of Pwd
		For n = 1 To Len(Password) 'calculate SeedVal 
			PwdVal += n Mod 256 Xor Asc(Mid(Password, n, 1)) Xor CLng(Fix(256 * rnd()))
		Next
		Randomize(PwdVal) 'initialize Random-Sequence
		For n = 1 To Len(Str) 'coding
			Mid(Str, n, 1) = Chr(CLng(Fix(256 * rnd())) Xor Asc(Mid(Str, n, 1)))
		Next
		Return Str
	End Function

	Private Sub Randomize(ByVal start As Long)
		rnd_seed = start
	End Sub

	Private Function rnd() As Double
		rnd_seed = (rnd_seed * 9301 + 49297) Mod 233280
		Return rnd_seed / 233280
	End Function
End Module
