Module General
    ''' <summary>
    ''' A stored value as a trimmed String, "" for Nothing.
    ''' </summary>
    Friend Function fld2str(ByVal value As Object) As String
        If value Is Nothing Then Return ""
        Return CStr(value).Trim
    End Function
End Module
