''' <summary>
''' Sends the active Excel workbook to a web service in one of three ways: as a standalone document,
''' into a process file described by a caller's Hashtable, or as a new process file created around
''' the document. Each path first makes sure the workbook exists on disk. It then copies the
''' workbook to the temp folder, fills a Hashtable of property fields, and passes the copy to a
''' WebService set up with the user, password and URL from DoRISSettings. The shared tmpFileName
''' holds the latest copy: each upload deletes the previous copy first, and closeMe removes the last
''' one. Caught exceptions still return True, so False comes only from an error reply of the web
''' service.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Friend Class Webservice_Excel
    ''' <summary>
    ''' Empty until the first upload; afterwards holds the full temp path of the last copy sent.
    ''' </summary>
    Private tmpFileName As String = ""

    ''' <summary>
    ''' Deletes the last temp copy if there is one. With On Error Resume Next, a locked or vanished
    ''' file is ignored, so this never raises.
    ''' </summary>
    Friend Sub closeMe()
        On Error Resume Next
        If Len(tmpFileName) > 0 Then
            If System.IO.File.Exists(tmpFileName) Then
                Kill(tmpFileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Has no setup work: the Try body is empty, so the result is always True.
    ''' </summary>
    Friend Function init() As Boolean
        Try

            Return True

        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, header)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uploads the workbook as a standalone document through addNewDocumentBrowser, with every
    ''' FREI* and ACCESS field set from the current user.
    ''' </summary>
    Friend Function newDocument(activeDocument As Microsoft.Office.Interop.Excel.Workbook) As Boolean
        Dim ws As New WebService
        Dim dokinh As String
        Dim propertiData As New Hashtable
        Try
            ' An empty Path means the workbook has never been saved to a file. Save is tried once,
            ' with any exception swallowed. If Path is still empty afterwards, the upload is
            ' abandoned and True is returned.
            If activeDocument.Path = "" Then
                Try
                    activeDocument.Save()
                Catch ex As Exception

                End Try
                If activeDocument.Path = "" Then
                    MsgBox("Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, header)
                    Return True
                End If

            ElseIf Not activeDocument.Saved Then
                ' A workbook that already has a file but unsaved edits is saved first, so the copy
                ' below includes them.
                activeDocument.Save()
            End If
28:         Cursor.Current = Cursors.WaitCursor
29:         ws.setUser(DoRISSettings.UserName)
30:         ws.setPass(DoRISSettings.DecPwd)
31:         ws.RootURL = DoRISSettings.Url

            ' Removing the previous copy is best-effort; any failure is swallowed here.
            Try
33:             If tmpFileName.Length > 0 Then
                    If System.IO.File.Exists(tmpFileName) Then
                        System.IO.File.Delete(tmpFileName)
                    End If
                End If
            Catch ex As Exception

            End Try
37:         tmpFileName = System.IO.Path.GetTempPath & activeDocument.Name
            ' The service receives a copy named like the workbook inside the temp folder, e.g.
            ' Budget.xlsx goes to <temp>\Budget.xlsx, not the open workbook's own file.
            FileCopy(activeDocument.FullName, tmpFileName)
            Dim dotIdx As Integer
            ' DOKINH is the name without its last extension: "Report.v2.xlsx" gives "Report.v2",
            ' and a name with no dot is used unchanged.
            dotIdx = activeDocument.Name.LastIndexOf(".")
            If dotIdx > -1 Then
                dokinh = activeDocument.Name.Substring(0, dotIdx)
            Else
                dokinh = activeDocument.Name
            End If
45:         propertiData.Add("URHEBNAM", DoRISSettings.UserLongName)
47:         propertiData.Add("DOKINH", dokinh)
            propertiData.Add("FREIANID", DoRISSettings.UserName)
            propertiData.Add("FREIANNA", DoRISSettings.UserLongName)
            propertiData.Add("FREIDID", DoRISSettings.UserName)
            propertiData.Add("FREIDNAM", DoRISSettings.UserLongName)
            propertiData.Add("ACCESS", DoRISSettings.UserName)

            Dim ret As String
49:         ret = ws.addNewDocumentBrowser(webBrowserMain, propertiData, tmpFileName)
50:         Cursor.Current = Cursors.Default
51:         If Len(ret) > 0 Then
52:
53:             MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & ret, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, header)
                Return False
            End If
            ' An empty reply from the service means success; any non-empty text was already shown
            ' as a connection error.
            Return True
        Catch ex As Exception
            Dim LineNumber As Integer = Erl()
55:         Cursor.Current = Cursors.Default
56:
57:         MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & LineNumber & vbCrLf & Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, header)
            ' A caught exception is reported with the Erl value and Err.Description but still
            ' returns True.
            Return True
        End Try
    End Function


    ''' <summary>
    ''' Same save, copy and DOKINH steps as newDocument, but the upload goes through
    ''' addNewDocumentToProcessFile with WFvalues passed through unchanged. Only URHEBNAM and DOKINH
    ''' are set here.
    ''' </summary>
    Friend Function newDocumentToProcessFile(activeDocument As Microsoft.Office.Interop.Excel.Workbook, WFvalues As Hashtable) As Boolean
        Dim selectedRow As System.Windows.Forms.DataGridViewRow = Nothing
        Dim ws As New WebService
        Dim dokinh As String
        Dim propertiData As New Hashtable

        ' Without WFvalues the method does nothing at all, not even a save, and returns True.
        If WFvalues Is Nothing Then
            Return True
        End If

        ' The save step here sits outside the Try. An exception from the Save for an unsaved
        ' workbook with a file therefore reaches the caller instead of a message box.
        If activeDocument.Path = "" Then
            Try
                activeDocument.Save()
            Catch ex As Exception

            End Try
            If activeDocument.Path = "" Then
                MsgBox("Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, header)
                Return True
            End If

        ElseIf Not activeDocument.Saved Then
            activeDocument.Save()
        End If

        Try
928:        Cursor.Current = Cursors.WaitCursor
929:        ws.setUser(DoRISSettings.UserName)
930:        ws.setPass(DoRISSettings.DecPwd)
931:        ws.RootURL = DoRISSettings.Url

            Try
933:            If tmpFileName.Length > 0 Then
                    If System.IO.File.Exists(tmpFileName) Then
                        System.IO.File.Delete(tmpFileName)
                    End If
                End If
            Catch ex As Exception

            End Try
937:        tmpFileName = System.IO.Path.GetTempPath & activeDocument.Name
            ' The temp copy is named exactly as in newDocument, so it replaces the copy from any
            ' earlier upload.
            FileCopy(activeDocument.FullName, tmpFileName)
            Dim dotIdx As Integer
            dotIdx = activeDocument.Name.LastIndexOf(".")
            If dotIdx > -1 Then
                dokinh = activeDocument.Name.Substring(0, dotIdx)
            Else
                dokinh = activeDocument.Name
            End If
945:        propertiData.Add("URHEBNAM", DoRISSettings.UserLongName)
947:        propertiData.Add("DOKINH", dokinh)

            Dim ret As String
949:        ret = ws.addNewDocumentToProcessFile(webBrowserMain, propertiData, tmpFileName, WFvalues)
950:        Cursor.Current = Cursors.Default
951:        If Len(ret) > 0 Then
952:
953:            MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & ret, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, header)
                Return False
            End If
            ' As in newDocument, only a non-empty reply is treated as failure.
            Return True
        Catch ex As Exception
            Dim LineNumber As Integer = Erl()
955:        Cursor.Current = Cursors.Default
956:
957:        MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & LineNumber & vbCrLf & Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, header)
            Return True
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Creates a process file in two service calls. First the document is uploaded hidden, then
    ''' createNewProcessFile builds the process. Two GUIDs are taken before anything else. guid goes
    ''' into the document's FREIDID, with FREIDNAM "Vorgang", and into the process fields.
    ''' guidDocument is the document's GUID field. Both are passed to the second call to connect the
    ''' two.
    ''' </summary>
    Friend Function createNewProcessWithDocument(activeDocument As Microsoft.Office.Interop.Excel.Workbook) As Boolean
        Dim ws As New WebService
        Dim newFolderData As New Hashtable
        Dim guid As String = ws.GetGUID
        Dim guidDocument As String = ws.GetGUID
        Dim dokinh As String
        Dim processFileID_ As String = ""
        Try
            If activeDocument.Path = "" Then
                Try
                    activeDocument.Save()
                Catch ex As Exception

                End Try
                If activeDocument.Path = "" Then
                    MsgBox("Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, header)
                    Return True
                End If

            ElseIf Not activeDocument.Saved Then
                activeDocument.Save()
            End If
808:        Cursor.Current = Cursors.WaitCursor
809:        ws.setUser(DoRISSettings.UserName)
810:        ws.setPass(DoRISSettings.DecPwd)
811:        ws.RootURL = DoRISSettings.Url

            Dim propertiData As New Hashtable
            Dim dotIdx As Integer
            dotIdx = activeDocument.Name.LastIndexOf(".")
            If dotIdx > -1 Then
                dokinh = activeDocument.Name.Substring(0, dotIdx)
            Else
                dokinh = activeDocument.Name
            End If
918:        propertiData.Add("DOKINH", dokinh)
940:        propertiData.Add("GUID", guidDocument)
            propertiData.Add("FREIANID", DoRISSettings.UserName)
            propertiData.Add("FREIANNA", DoRISSettings.UserLongName)
            ' Unlike newDocument, FREIDID here is the process guid, not the user id.
            propertiData.Add("FREIDID", guid)
            propertiData.Add("FREIDNAM", "Vorgang")
            propertiData.Add("ACCESS", DoRISSettings.UserName)
            propertiData.Add("URHEBNAM", DoRISSettings.UserLongName)


            Try
33:             If tmpFileName.Length > 0 Then
                    If System.IO.File.Exists(tmpFileName) Then
                        System.IO.File.Delete(tmpFileName)
                    End If
                End If
            Catch ex As Exception

            End Try
37:         tmpFileName = System.IO.Path.GetTempPath & activeDocument.Name
            ' The copy must exist before the hidden upload, which reads it from tmpFileName.
            FileCopy(activeDocument.FullName, tmpFileName)
            Dim retdoc As String
949:        retdoc = ws.addNewDocumentToProcessFileHidden(webBrowserMain, propertiData, tmpFileName)
950:        Cursor.Current = Cursors.Default
            ' A numeric reply is taken as an id and passed on as processFileID_. A non-numeric,
            ' non-empty reply is shown as an error and returns False. An empty reply continues
            ' with processFileID_ still empty.
            If IsNumeric(retdoc) Then
                processFileID_ = retdoc
                retdoc = ""
951:
            Else
                If Len(retdoc) > 0 Then
952:
953:                MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & retdoc, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, header)
                    Return False
                End If
            End If
847:        newFolderData.Add("AKTEINH", dokinh)
            newFolderData.Add("FREIANID", DoRISSettings.UserName)
            newFolderData.Add("FREIANNA", DoRISSettings.UserLongName)
            newFolderData.Add("FREIDID", guid)
            newFolderData.Add("FREIDNAM", "Vorgang")
            newFolderData.Add("ACCESS", DoRISSettings.UserName)
            ' URHEBAM and ERFAM get today's date in dd.MM.yyyy form: two-digit day and month,
            ' four-digit year, dots between.
            newFolderData.Add("URHEBAM", Now.ToString("dd.MM.yyyy"))
            newFolderData.Add("URHEBNAM", DoRISSettings.UserLongName)
            newFolderData.Add("ERFAM", Now.ToString("dd.MM.yyyy"))
860:        retdoc = ws.createNewProcessFile(webBrowserMain, newFolderData, guid, guidDocument, processFileID_)
            ' Only a numeric reply counts as success here. An empty reply also leads to the
            ' message box and returns False.
            If IsNumeric(retdoc) Then
                processFileID_ = retdoc
                retdoc = ""
            Else
                MsgBox(retdoc, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, header)
                Return False
            End If

            Return True
        Catch ex As Exception
            ' Exceptions from either service call end here and return True, after the wait cursor
            ' is reset.
            Dim LineNumber As Integer = Erl()
955:        Cursor.Current = Cursors.Default
956:
957:        MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & LineNumber & vbCrLf & Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, header)
            Return True
        End Try
    End Function


End Class
