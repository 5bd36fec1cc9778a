' Sends the active Word document to a document web service and creates records for it there. Each
' of the three upload functions follows the same order: save the document, delete the previous
' temporary copy, copy the saved file into the temp folder, build a Hashtable of field values from
' the user settings and the file name, then pass the table and the copy to a WebService call that
' uses the main web browser. The one tmpFileName field is shared by all three, so each upload
' replaces the last copy, and closeMe removes whatever copy remains. Errors are reported to the
' user in message boxes rather than thrown.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Windows.Forms
Imports Word = Microsoft.Office.Interop.Word
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class Webservice_Word

    ''' <summary>
    ''' Path of the most recent temporary copy, or empty before the first upload; closeMe relies on
    ''' it to find the file to delete.
    ''' </summary>
    Private tmpFileName As String

    Public Sub New()
        tmpFileName = ""
    End Sub
    ''' <summary>
    ''' On Error Resume Next lets a missing or locked temporary file pass without raising, so
    ''' shutdown continues.
    ''' </summary>
    Friend Sub closeMe()
        On Error Resume Next
        If Len(tmpFileName) > 0 Then
            If File.Exists(tmpFileName) Then
                Kill(tmpFileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Try body only assigns True, so the function returns True.
    ''' </summary>
    Friend Function init() As Boolean
        Try
            init = True
        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, mainModul.header)
            init = False
        End Try
    End Function

    ''' <summary>
    ''' Returns False only when the service replies with non-empty text. It returns True when the
    ''' document still has no path after the save attempt, and also after an unexpected exception,
    ''' so True does not by itself mean the upload happened.
    ''' </summary>
    Friend Function newDocument(ByVal activeDocument As Word.Document) As Boolean

        Dim Ws As WebService = New WebService()
        Dim dokumentenname As String
        Dim NewValues As Hashtable = New Hashtable()
        Dim lastIndex As Integer
        Dim ErrStr As String

        Try
            ' An empty Path means the document has never been written to disk. Save is tried, and
            ' any failure is ignored, because the Path check that follows decides whether to stop.
            If activeDocument.Path = "" Then
                Try
                    activeDocument.Save()
                Catch ex As Exception
                End Try
                If activeDocument.Path = "" Then
                    MsgBox("Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden.", MsgBoxStyle.Information, mainModul.header)
                    Return True
                End If
            ElseIf Not activeDocument.Saved Then
                activeDocument.Save()
            End If

28:         Cursor.Current = Cursors.WaitCursor
29:         Ws.setUser(DoRISSettings.UserName)
30:         Ws.setPass(DoRISSettings.DecPwd)
31:         Ws.RootURL = DoRISSettings.Url

            ' Deletes the copy left by an earlier upload; failures are swallowed so that a locked
            ' old copy does not block this upload.
            Try
33:             If tmpFileName.Length > 0 Then
                    If File.Exists(tmpFileName) Then
                        File.Delete(tmpFileName)
                    End If
                End If
            Catch ex As Exception

            End Try

37:         tmpFileName = Path.GetTempPath() & activeDocument.Name
            ' The upload is a copy of the file on disk, which holds the edits since they were saved
            ' above. The copy keeps the document's own name, so documents with the same name share
            ' one temp path.
            FileCopy(activeDocument.FullName, tmpFileName)

            ' The extension is cut at the last dot, so "Bericht.v2.docx" gives "Bericht.v2", and a
            ' name without any dot is used whole.
            lastIndex = activeDocument.Name.LastIndexOf(".")
            If lastIndex > -1 Then
                dokumentenname = activeDocument.Name.Substring(0, lastIndex)
            Else
                dokumentenname = activeDocument.Name
            End If

45:         NewValues.Add("URHEBNAM", DoRISSettings.UserLongName)
47:         NewValues.Add("DOKINH", dokumentenname)
            ' Each ID key gets the user's login name and each name key gets the user's long name.
            NewValues.Add("FREIANID", DoRISSettings.UserName)
            NewValues.Add("FREIANNA", DoRISSettings.UserLongName)
            NewValues.Add("FREIDID", DoRISSettings.UserName)
            NewValues.Add("FREIDNAM", DoRISSettings.UserLongName)
            NewValues.Add("ACCESS", DoRISSettings.UserName)

49:         ErrStr = Ws.addNewDocumentBrowser(mainModul.webBrowserMain, NewValues, tmpFileName)
50:         Cursor.Current = Cursors.Default
51:         If Len(ErrStr) > 0 Then
52:
53:             MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & ErrStr, MsgBoxStyle.Critical, mainModul.header)
                ' Any non-empty reply from addNewDocumentBrowser is treated as a connection error
                ' and shown in full.
                Return False
            End If

        Catch ex As Exception
            Dim errLine As Integer = Erl()
55:         Cursor.Current = Cursors.Default
56:
57:         MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & errLine & vbCrLf & Err.Description, MsgBoxStyle.Critical, mainModul.header)
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Follows the newDocument sequence but sends only the author and content fields, and passes
    ''' WFvalues on to the service unchanged. A Nothing WFvalues returns True before anything is
    ''' saved or copied.
    ''' </summary>
    Friend Function newDocumentToProcessFile(ByVal activeDocument As Word.Document, ByVal WFvalues As Hashtable) As Boolean

        Dim Ws As WebService = New WebService()
        Dim dokumentenname As String
        Dim NewValues As Hashtable = New Hashtable()
        Dim lastIndex As Integer
        Dim ErrStr As String
        Dim selRow As DataGridViewRow = Nothing

        If WFvalues Is Nothing Then  'Keine Reiter im WF ausgewählt
            Return True
        End If
        ' Unlike newDocument, this save step sits outside the outer Try, so an exception from the
        ' Save call on an already stored document reaches the caller instead of a message box.
        If activeDocument.Path = "" Then
            Try
                activeDocument.Save()
            Catch ex As Exception
            End Try
            If activeDocument.Path = "" Then
                MsgBox("Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden.", MsgBoxStyle.Information, mainModul.header)
                Return True
            End If
        ElseIf Not activeDocument.Saved Then
            activeDocument.Save()
        End If
        Try

928:        Cursor.Current = Cursors.WaitCursor
929:        Ws.setUser(DoRISSettings.UserName)
930:        Ws.setPass(DoRISSettings.DecPwd)
931:        Ws.RootURL = DoRISSettings.Url

            Try
933:            If tmpFileName.Length > 0 Then
                    If File.Exists(tmpFileName) Then
                        File.Delete(tmpFileName)
                    End If
                End If
            Catch ex As Exception

            End Try

937:        tmpFileName = Path.GetTempPath() & activeDocument.Name
            FileCopy(activeDocument.FullName, tmpFileName)

            lastIndex = activeDocument.Name.LastIndexOf(".")
            If lastIndex > -1 Then
                dokumentenname = activeDocument.Name.Substring(0, lastIndex)
            Else
                dokumentenname = activeDocument.Name
            End If

945:        NewValues.Add("URHEBNAM", DoRISSettings.UserLongName)
947:        NewValues.Add("DOKINH", dokumentenname)

949:        ErrStr = Ws.addNewDocumentToProcessFile(mainModul.webBrowserMain, NewValues, tmpFileName, WFvalues)
950:        Cursor.Current = Cursors.Default
951:        If Len(ErrStr) > 0 Then
952:
953:            MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & ErrStr, MsgBoxStyle.Critical, mainModul.header)
                ' A non-empty reply from addNewDocumentToProcessFile ends the call with False; an
                ' empty reply counts as success.
                Return False
            End If

        Catch ex As Exception
            Dim errLine As Integer = Erl()
955:        Cursor.Current = Cursors.Default
956:
957:        MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & errLine & vbCrLf & Err.Description, MsgBoxStyle.Critical, mainModul.header)
        Finally

        End Try
        Return True

    End Function

    ''' <summary>
    ''' Works in two requests: a hidden document upload that should return the new file's numeric
    ''' ID, then createNewProcessFile for a process record. The freiID and GUID values are generated
    ''' once before either request, so both requests carry the same values and can be matched on the
    ''' server.
    ''' </summary>
    Friend Function createNewProcessWithDocument(ByVal activeDocument As Word.Document) As Boolean
        Dim Ws As WebService = New WebService()
        Dim dokumentenname As String
        Dim NewValues As Hashtable = New Hashtable()
        Dim lastIndex As Integer
        Dim ErrStr As String
        Dim freiID As String = Ws.GetGUID()
        Dim GUID As String = Ws.GetGUID()
        Dim fileID As String = ""

        Try
            If activeDocument.Path = "" Then
                Try
                    activeDocument.Save()
                Catch ex As Exception
                End Try
                If activeDocument.Path = "" Then
                    MsgBox("Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden.", MsgBoxStyle.Information, mainModul.header)
                    Return True
                End If
            ElseIf Not activeDocument.Saved Then
                activeDocument.Save()
            End If

808:        Cursor.Current = Cursors.WaitCursor
809:        Ws.setUser(DoRISSettings.UserName)
810:        Ws.setPass(DoRISSettings.DecPwd)
811:        Ws.RootURL = DoRISSettings.Url


            ' Replaces the table created at declaration, so the first request starts with only the
            ' fields added here.
            NewValues = New Hashtable
            lastIndex = activeDocument.Name.LastIndexOf(".")
            If lastIndex > -1 Then
                dokumentenname = activeDocument.Name.Substring(0, lastIndex)
            Else
                dokumentenname = activeDocument.Name
            End If


918:        NewValues.Add("DOKINH", dokumentenname)
940:        NewValues.Add("GUID", GUID)

            NewValues.Add("FREIANID", DoRISSettings.UserName)
            NewValues.Add("FREIANNA", DoRISSettings.UserLongName)
            ' FREIDID gets the generated freiID and FREIDNAM gets the fixed text "Vorgang", where
            ' newDocument uses the user's login and long name for these keys.
            NewValues.Add("FREIDID", freiID)
            NewValues.Add("FREIDNAM", "Vorgang")

            NewValues.Add("ACCESS", DoRISSettings.UserName)
            NewValues.Add("URHEBNAM", DoRISSettings.UserLongName)

            Try
33:             If tmpFileName.Length > 0 Then
                    If File.Exists(tmpFileName) Then
                        File.Delete(tmpFileName)
                    End If
                End If
            Catch ex As Exception

            End Try

37:         tmpFileName = Path.GetTempPath() & activeDocument.Name
            FileCopy(activeDocument.FullName, tmpFileName)
949:        ErrStr = Ws.addNewDocumentToProcessFileHidden(mainModul.webBrowserMain, NewValues, tmpFileName)
950:        Cursor.Current = Cursors.Default

            ' A numeric reply such as "4711" becomes fileID and the error text is cleared.
            ' Non-numeric, non-empty text ends the call with False. An empty reply passes both
            ' checks, so step two runs with fileID still empty.
            If IsNumeric(ErrStr) Then
                fileID = ErrStr
                ErrStr = ""
951:
            Else
                If Len(ErrStr) > 0 Then
952:
953:                MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & ErrStr, MsgBoxStyle.Critical, mainModul.header)
                    Return False
                End If
            End If 'Verarbeitung hat geklappt


            ' A new table for the process record. The two date fields are today's date as
            ' day.month.four-digit-year, taken from the local clock.
            NewValues = New Hashtable

847:        NewValues.Add("AKTEINH", dokumentenname)
            NewValues.Add("FREIANID", DoRISSettings.UserName)
            NewValues.Add("FREIANNA", DoRISSettings.UserLongName)
            NewValues.Add("FREIDID", freiID)
            NewValues.Add("FREIDNAM", "Vorgang")

            NewValues.Add("ACCESS", DoRISSettings.UserName)
            NewValues.Add("URHEBAM", Now.ToString("dd.MM.yyyy"))
            NewValues.Add("URHEBNAM", DoRISSettings.UserLongName)
            NewValues.Add("ERFAM", Now.ToString("dd.MM.yyyy"))

860:        ErrStr = Ws.createNewProcessFile(mainModul.webBrowserMain, NewValues, freiID, GUID, fileID)
            ' Here any non-numeric reply, including an empty one, is shown and returns False. A
            ' numeric reply overwrites fileID with the value the second call returned.
            If IsNumeric(ErrStr) Then
                fileID = ErrStr
                ErrStr = ""
            Else
                MsgBox(ErrStr, MsgBoxStyle.Information, mainModul.header)
                Return False
            End If
            Return True
        Catch ex As Exception
            Dim errLine As Integer = Erl()
955:        Cursor.Current = Cursors.Default
956:
957:        MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & errLine & vbCrLf & Err.Description, MsgBoxStyle.Critical, mainModul.header)
            ' An unexpected exception in either request still returns True after the message box.
            Return True
        End Try

    End Function

End Class
