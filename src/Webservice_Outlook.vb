' Turns an Outlook mail item into a saved .msg file and uploads it, with field values, to a server
' through WebService, in one of three ways: as a standalone document, into an existing process
' file, or as the first document of a new process file. Each upload method sets up a fresh
' WebService from DoRISSettings and wraps the mail in the COM object from getHIRedemption. It then
' writes the mail to the shared tmpFileName path and hands that path plus a Hashtable of fields to
' the server call. init or the first upload picks the path, each upload overwrites the file there,
' and closeMe deletes it.
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class Webservice_Outlook

    ''' <summary>
    ''' Shared by all upload methods so one temp path is reused across calls; empty means no path
    ''' has been chosen yet.
    ''' </summary>
    Dim tmpFileName As String = ""

    ''' <summary>
    ''' Deletes the last saved .msg, if any; any error, such as the file being locked, is ignored
    ''' because of On Error Resume Next.
    ''' </summary>
    Friend Sub closeMe()
        On Error Resume Next
        If Len(tmpFileName) > 0 Then
            If System.IO.File.Exists(tmpFileName) = True Then
                Kill(tmpFileName)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The .msg path differs from the unique .tmp name only by its extension.
    ''' </summary>
    Friend Function init() As Boolean
        Try
216:        tmpFileName = GetTmpFile()
217:        tmpFileName = Replace(tmpFileName, ".tmp", ".msg")
            Return True
        Catch ex As Exception
            ' The message includes Erl(), the most recent numeric label reached before the
            ' failure, followed by the exception text.
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns False only when the server call returns a non-empty string; a missing COM object,
    ''' success and a caught exception all return True.
    ''' </summary>
    Friend Function newDocument(ByVal MailItem As Outlook.MailItem) As Boolean
        Dim mywebservice As New WebService
        Dim values As New Hashtable
        Try
28:         System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
29:         mywebservice.setUser(DoRISSettings.UserName)
30:         mywebservice.setPass(DoRISSettings.DecPwd)
31:         mywebservice.RootURL = DoRISSettings.Url

            Dim retval As String
33:         If tmpFileName.Length > 0 Then
                ' Deleting first makes SaveAs write a fresh file rather than meet the one from the
                ' previous upload; a failed delete is ignored.
                Try
                    If System.IO.File.Exists(tmpFileName) = True Then
34:                     Kill(tmpFileName)
                    End If
                Catch ex As Exception
                End Try
36:
            Else
37:             tmpFileName = GetTmpFile()
38:             tmpFileName = Replace(tmpFileName, ".tmp", ".msg")
            End If

            ' Declared without a type, so it is Object and every member used below is bound at run
            ' time.
            Dim redemtion
39:         redemtion = getHIRedemption()
            ' No COM object means nothing is uploaded, and getHIRedemption has already told the
            ' user.
            If redemtion Is Nothing Then
                Return True
            End If
40:         redemtion.Item = MailItem
44:         redemtion.SaveAs(tmpFileName)

45:         values.Add("URHEBNAM", redemtion.SenderName)
            Dim aktenInhalt As String
            Dim retDate As DateTime

47:         aktenInhalt = redemtion.Subject
            ' A blank or whitespace-only subject is sent as "(leer)", so DOKINH is never empty.
            If aktenInhalt.Trim.Length = 0 Then
                aktenInhalt = "(leer)"
            End If
48:         values.Add("DOKINH", aktenInhalt)
            ' If reading ReceivedTime fails, URHEBAM is simply left out of the fields.
            Try
                retDate = redemtion.ReceivedTime
                ' Comparing a DateTime with Nothing compares it with DateTime.MinValue, so an
                ' unset date also leaves URHEBAM out; a real date such as 5 March 2024 becomes
                ' "05.03.2024".
                If Not retDate = Nothing Then
                    values.Add("URHEBAM", retDate.ToString("dd.MM.yyyy"))
                End If

            Catch ex As Exception

            End Try

            ' The current user is entered both in the FREIAN* and FREID* pairs and as ACCESS.
            values.Add("FREIANID", DoRISSettings.UserName)
            values.Add("FREIANNA", DoRISSettings.UserLongName)
            values.Add("FREIDID", DoRISSettings.UserName)
            values.Add("FREIDNAM", DoRISSettings.UserLongName)
            values.Add("ACCESS", DoRISSettings.UserName)

            Try

            Catch ex As Exception

            End Try

49:         retval = mywebservice.addNewDocumentBrowser(mainModul.webBrowserMain, values, tmpFileName)

50:         System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

51:         If Len(retval) > 0 Then
52:
53:             MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & retval, MsgBoxStyle.Critical, header)
                ' The server signals failure with a non-empty text, which is shown above as the
                ' technical message.
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Erl() is read first so the cursor reset and message box cannot change it.
            Dim linenumber As Integer = Erl()
55:         System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
56:
57:         MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & linenumber & vbCrLf & Err.Description, MsgBoxStyle.Critical, header)
        End Try
        ' Reached only after the Catch, so an exception is reported to the user but still returns
        ' True.
        Return True
    End Function
    ''' <summary>
    ''' Same flow as newDocument, but the fields carry no user entries and WFvalues is passed on to
    ''' the server call to pick the target process file.
    ''' </summary>
    Friend Function newDocumentToProcessFile(ByVal MailItem As Outlook.MailItem, ByVal WFvalues As Hashtable) As Boolean
        Dim mywebservice As New WebService
        Dim values As New Hashtable
        ' Without process values there is no target, so the method returns True without touching
        ' the temp file or the server.
        If WFvalues Is Nothing Then Return True

        Dim rowStreamFreiWF As DataGridViewRow = Nothing

        Try
928:        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
929:        mywebservice.setUser(DoRISSettings.UserName)
930:        mywebservice.setPass(DoRISSettings.DecPwd)
931:        mywebservice.RootURL = DoRISSettings.Url

            Dim retval As String
933:        If tmpFileName.Length > 0 Then
                Try
                    If System.IO.File.Exists(tmpFileName) = True Then
934:                    Kill(tmpFileName)
                    End If
                Catch ex As Exception
                End Try
936:
            Else
937:            tmpFileName = GetTmpFile()
938:            tmpFileName = Replace(tmpFileName, ".tmp", ".msg")
            End If

            Dim redemtion
939:        redemtion = getHIRedemption()
            If redemtion Is Nothing Then

                Return True
            End If
940:        redemtion.Item = MailItem
944:        redemtion.SaveAs(tmpFileName)

945:        values.Add("URHEBNAM", redemtion.SenderName)
            Dim aktenInhalt As String
            Dim retDate As DateTime

            aktenInhalt = redemtion.Subject
            If aktenInhalt.Trim.Length = 0 Then
                aktenInhalt = "(leer)"
            End If
947:        values.Add("DOKINH", aktenInhalt)
            Try
                retDate = redemtion.ReceivedTime
                If Not retDate = Nothing Then
                    values.Add("URHEBAM", retDate.ToString("dd.MM.yyyy"))
                End If

            Catch ex As Exception

            End Try

            ' WFvalues goes to the server as a separate argument and is not merged into values.
            retval = mywebservice.addNewDocumentToProcessFile(mainModul.webBrowserMain, values, tmpFileName, WFvalues)

950:        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

951:        If Len(retval) > 0 Then
952:
953:            MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & retval, MsgBoxStyle.Critical, header)
                Return False
            End If
            Return True
        Catch ex As Exception
            Dim linenumber As Integer = Erl()
955:        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
956:
957:        MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & linenumber & vbCrLf & Err.Description, MsgBoxStyle.Critical, header)
        Finally

        End Try
        ' Reached only after an exception has been shown, so callers see True in that case as
        ' well.
        Return True
    End Function
    Private Sub addDocumentToLaufweg(ByVal rownumberDocument As String, ByVal rownumberWF As String)

    End Sub
    ''' <summary>
    ''' Returns the empty string if GetTempFileName fails, after showing the error; callers then
    ''' replace ".tmp" in an empty string.
    ''' </summary>
    Private Function GetTmpFile() As String
        Dim ret As String = ""
        Try
            ' GetTempFileName creates an empty file with a unique name in the user's temp folder.
            ret = System.IO.Path.GetTempFileName()
            ' Only the unique name is used, with .msg for .tmp, so the empty file it made goes.
            System.IO.File.Delete(ret)

        Catch ex As Exception
            MsgBox("Fehler in Zeile 653:" & ex.Message, MsgBoxStyle.Information, header)
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' Makes two server calls in order: first the mail is stored as a hidden document, then the
    ''' process file is created and linked to it by newGUID, uniqueGUID and the row number from the
    ''' first call.
    ''' </summary>
    Friend Function createNewProcessWithDocument(ByVal MailItem As Outlook.MailItem) As Boolean
        Dim mywebservice As New WebService
        Dim values As New Hashtable
        Dim retval As String
        ' newGUID serves as FREIDID in both field sets and is passed to createNewProcessFile;
        ' uniqueGUID is the document's GUID field.
        Dim newGUID As String = mywebservice.GetGUID
        Dim uniqueGUID As String = mywebservice.GetGUID

        ' Stays empty unless the document upload returns a number.
        Dim rownumberProcessFile As String = ""
        Try
808:        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
809:        mywebservice.setUser(DoRISSettings.UserName)
810:        mywebservice.setPass(DoRISSettings.DecPwd)
811:        mywebservice.RootURL = DoRISSettings.Url
            Dim redemtion
839:        redemtion = getHIRedemption()
            If redemtion Is Nothing Then
                Return True
            End If
840:        redemtion.Item = MailItem
            ' values2 holds the document's fields; values, filled later, holds the process file's
            ' fields.
            Dim values2 As New Hashtable

            Dim aktenInhalt As String
            Dim retDate As DateTime

            aktenInhalt = redemtion.Subject

            If aktenInhalt.Trim.Length = 0 Then
                aktenInhalt = "(leer)"
            End If
            Try
                retDate = redemtion.ReceivedTime
                If Not retDate = Nothing Then
                    values2.Add("URHEBAM", retDate.ToString("dd.MM.yyyy"))
                End If
            Catch ex As Exception

            End Try
918:        values2.Add("DOKINH", aktenInhalt)
940:        values2.Add("GUID", uniqueGUID)
            values2.Add("FREIANID", DoRISSettings.UserName)
            values2.Add("FREIANNA", DoRISSettings.UserLongName)
            ' The document is released to the process identified by newGUID under the name
            ' "Vorgang", not to the user as in newDocument.
            values2.Add("FREIDID", newGUID)
            values2.Add("FREIDNAM", "Vorgang")
            values2.Add("ACCESS", DoRISSettings.UserName)
            values2.Add("URHEBNAM", redemtion.SenderName)
33:         If tmpFileName.Length > 0 Then
                ' The .msg is only written after the fields are collected, just before the hidden
                ' upload.
                Try
                    If System.IO.File.Exists(tmpFileName) = True Then
34:                     Kill(tmpFileName)
                    End If
                Catch ex As Exception
                End Try
36:
            Else
37:             tmpFileName = GetTmpFile()
38:             tmpFileName = Replace(tmpFileName, ".tmp", ".msg")
            End If
            redemtion.SaveAs(tmpFileName)
949:        retval = mywebservice.addNewDocumentToProcessFileHidden(mainModul.webBrowserMain, values2, tmpFileName)
            Dim retStr As String

950:        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' A numeric reply is the document's row number, e.g. "4711" is kept for
            ' createNewProcessFile. An empty reply passes through, with the row number left empty.
            If IsNumeric(retval) Then
                rownumberProcessFile = retval
                retval = ""
951:            'document successful added to processfile
            ElseIf Len(retval) > 0 Then
952:
953:            MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & retval, MsgBoxStyle.Critical, header)
                Return False
            End If

845:        retStr = redemtion.Subject


            If retStr.Trim.Length = 0 Then
                retStr = "(leer)"
            End If

847:        values.Add("AKTEINH", retStr)
            Try
                retDate = redemtion.ReceivedTime
                If Not retDate = Nothing Then
                    values.Add("URHEBAM", retDate.ToString("dd.MM.yyyy"))
                End If
            Catch e As Exception
                values.Add("URHEBAM", Now.ToString("dd.MM.yyyy"))
            End Try

            values.Add("FREIANID", DoRISSettings.UserName)
            values.Add("FREIANNA", DoRISSettings.UserLongName)
            values.Add("FREIDID", newGUID)
            values.Add("FREIDNAM", "Vorgang")
            values.Add("ACCESS", DoRISSettings.UserName)
            ' For the process file, the author is the current user rather than the mail's sender.
            values.Add("URHEBNAM", DoRISSettings.UserLongName)
            values.Add("ERFAM", Now.ToString("dd.MM.yyyy"))

860:        retval = mywebservice.createNewProcessFile(mainModul.webBrowserMain, values, newGUID, uniqueGUID, rownumberProcessFile)

            ' Any non-numeric reply, including an empty one, is shown as is and ends with False.
            If IsNumeric(retval) Then
                rownumberProcessFile = retval
                retval = ""
                'document successful added to processfile
            Else
                MsgBox(retval, MsgBoxStyle.Information, header)
                Return False
            End If

            Return True
        Catch ex As Exception
            Dim linenumber As Integer = Erl()
955:        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
956:
957:        MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & linenumber & vbCrLf & Err.Description, MsgBoxStyle.Critical, header)
        End Try
        Return True

    End Function
    ''' <summary>
    ''' Tries the ProgID HIORedemption.HIOSafeMailItem first, ignoring its failure, then
    ''' HIRedemption.HISafeMailItem. A failure in the second attempt reaches the outer Catch, which
    ''' shows the same message; callers treat the Nothing result as nothing to upload.
    ''' </summary>
    Private Function getHIRedemption()

        Dim result

        result = Nothing

        Try
            Try
                result = CreateObject("HIORedemption.HIOSafeMailItem")

            Catch ex As Exception

            End Try

            If result Is Nothing Then
                result = CreateObject("HIRedemption.HISafeMailItem")
                If result Is Nothing Then
                    MsgBox("Fehler beim Starten von HIORedemption", MsgBoxStyle.Information, header)
                    Return Nothing
                Else
                    Return result
                End If
            Else
                Return result
            End If
        Catch ex As Exception
            MsgBox("Fehler beim Starten von HIORedemption", MsgBoxStyle.Information, header)
            Return Nothing
        End Try

    End Function

End Class
