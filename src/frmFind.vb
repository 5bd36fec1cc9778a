''' <summary>
''' The case-file picker: one column per field of DoRISSettings.wfRow, one row per case file of the
''' user and of those the user deputises for. ret is the chosen row, Nothing on Cancel.
''' </summary>
Public Class frmFind
    Friend ret As DataGridViewRow = Nothing

    Private Sub frmFind_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            Dim fields() As String = DoRISSettings.wfRow.Split(",")
            Dim captions() As String = DoRISSettings.wfCaption.Split(",")
            Dim sizes() As String = DoRISSettings.wfSize.Split(",")
            For i As Integer = 0 To fields.Length - 1
                Dim column As New DataGridViewTextBoxColumn
                column.DataPropertyName = fields(i).Trim
                column.Name = fields(i).Trim
                column.HeaderText = If(i < captions.Length, captions(i), fields(i))
                ' wfSize is given in twips, 15 to a pixel.
                If i < sizes.Length AndAlso IsNumeric(sizes(i)) Then column.Width = CInt(sizes(i)) \ 15
                DataGridView1.Columns.Add(column)
            Next

            Dim web As New WebService
            web.setUser(DoRISSettings.UserName)
            web.setPass(DoRISSettings.DecPwd)
            web.RootURL = DoRISSettings.Url
            Dim reply() As String = web.showCurrentProcessFiles(0, -1, fields, DoRISSettings.userRefId)
            If reply Is Nothing OrElse reply.Length < fields.Length Then Exit Sub
            For row As Integer = 0 To reply.Length \ fields.Length - 1
                Dim values(fields.Length - 1) As Object
                Array.Copy(reply, row * fields.Length, values, 0, fields.Length)
                DataGridView1.Rows.Add(values)
            Next
        Catch ex As Exception
            MsgBox("Fehler beim Laden der Vorgänge" & vbNewLine & ex.Message, MsgBoxStyle.Information, header)
        End Try
    End Sub

    Private Sub choose(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click, DataGridView1.CellDoubleClick
        ret = DataGridView1.CurrentRow
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
