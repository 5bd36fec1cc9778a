' Hands an open PowerPoint presentation to a document web service. Each upload path first makes
' sure the presentation exists as a saved file, copies that file into the temp folder, and builds
' a Hashtable of field values. It then passes both to a WebService call. The three entry points
' add a plain document, add a document with workflow values, or upload a document hidden and then
' create a process file that refers to it. The field tmpFileName is shared by all three: each call
' deletes the previous copy before making a new one, and closeMe removes whatever copy is left.
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' ComVisible(False) hides this class from COM clients even if the assembly as a whole is exposed
''' to COM.
''' </summary>
<ComVisible(False)>
Friend Class Webservice_PowerPoint
    ''' <summary>
    ''' Path of the most recent temp copy, empty until the first upload; each upload method
    ''' overwrites it and closeMe deletes the file it names.
    ''' </summary>
    Dim tmpFileName As String

    Public Sub New()
        Me.tmpFileName = ""
    End Sub

    Friend Sub closeMe()
        ' Errors are ignored from here on, so a copy that is locked or already gone does not raise
        ' during shutdown.
        On Error Resume Next
        ' beim schließen wird die temp-datei gelöscht, falls sie noch existiert.
        If Len(tmpFileName) > 0 Then
            If System.IO.File.Exists(tmpFileName) Then
                Kill(tmpFileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Try body only sets the result, so in practice this returns True.
    ''' </summary>
    Friend Function init() As Boolean
        Try

            init = True
        Catch ex1 As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex1.Message, vbInformation, mainModul.header)
            init = False
        End Try
    End Function 'init

    ' neu eingetroffenes Dokument in Präsentation soll nach DoRIS eingefügt werden
    Friend Function newDocument(ByVal activeDocument As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
        ' Saves the presentation, copies it, fills the default author, release and access fields,
        ' and uploads through addNewDocumentBrowser; server errors give False, and the other exits
        ' give True.
        Dim docKurzinfo As String
        Dim ws As New WebService
        Dim i As Integer
        Dim values As New Collections.Hashtable

        Try

            ' 28.03.2019 Prüfung oder die Datei schon gespeichert ist; ansonst die Datei in der PowerPoint Shape Liste #58
            If activeDocument.Path = "" Then
                ' Saving a never-stored presentation can fail or be cancelled; the exception is
                ' swallowed and the Path check below decides what happens.
                Try
                    activeDocument.Save()
                Catch ex As Exception

                End Try

                ' A still-empty Path means there is no file on disk to copy, so the method stops
                ' here and returns True without contacting the server.
                If activeDocument.Path = "" Then
                    MsgBox("Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden.", vbInformation, mainModul.header)
                    Return True
                End If

            ElseIf Not activeDocument.Saved Then
                ' A stored but modified presentation is saved so the file copied below matches
                ' what the user sees.
                activeDocument.Save()
            End If

28:         Cursor.Current = Cursors.WaitCursor

            ' webservice mit benötigten daten füllen
29:         ws.setUser(DoRISSettings.UserName)
30:         ws.setPass(DoRISSettings.DecPwd)
31:         ws.RootURL = DoRISSettings.Url

            ' evtl. vorherige tmp-datei löschen!
            Try
33:             If tmpFileName.Length > 0 Then
                    ' Removes the copy left by an earlier call, which may have had another name;
                    ' failures are swallowed so a locked old copy does not block this upload.
                    If System.IO.File.Exists(tmpFileName) Then
                        System.IO.File.Delete(tmpFileName)
                    End If
                End If
            Catch ex As Exception

            End Try

37:         tmpFileName = System.IO.Path.GetTempPath & activeDocument.Name
            ' The upload reads a copy taken from FullName, the file on disk, which holds the edits
            ' since they were saved above. GetTempPath ends with a separator, so "Plan.pptx"
            ' becomes the temp folder plus "Plan.pptx".
            FileCopy(activeDocument.FullName, tmpFileName)

            ' Strips the last extension for the short description: "Plan.v2.pptx" gives index 7
            ' and "Plan.v2"; a name without a dot is used whole.
            i = activeDocument.Name.LastIndexOf(".")
            If i > -1 Then
                docKurzinfo = activeDocument.Name.Substring(0, i)
            Else
                docKurzinfo = activeDocument.Name
            End If

            'Standardfelder ausfüllen => zu übergebendes Array fuellen

45:         values.Add("URHEBNAM", DoRISSettings.UserLongName)
47:         values.Add("DOKINH", docKurzinfo)
            ' The logged-in user's id and long name fill the release and access fields;
            ' Hashtable.Add throws on a repeated key, so each key appears only once.
            values.Add("FREIANID", DoRISSettings.UserName)
            values.Add("FREIANNA", DoRISSettings.UserLongName)
            values.Add("FREIDID", DoRISSettings.UserName)
            values.Add("FREIDNAM", DoRISSettings.UserLongName)
            values.Add("ACCESS", DoRISSettings.UserName)

            ' neues Dokument suchen
49:         Dim msg As String = ws.addNewDocumentBrowser(webBrowserMain, values, tmpFileName)
50:         Cursor.Current = Cursors.Default
51:         If Len(msg) > 0 Then
52:
53:             MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & msg, vbCritical, header)
                ' addNewDocumentBrowser returns text only on failure; any non-empty reply is shown
                ' as a connection error.
                Return False
            End If
            Return True

        Catch ex1 As Exception
            ' Erl is read first; it gives the most recent numeric label reached before the
            ' exception, and that value goes into the message.
            Dim myErrLine As Integer = Erl()
55:         Cursor.Current = Cursors.Default
57:         MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & myErrLine & vbCrLf & Err.Description, vbCritical, header)

            ' The error path reports the problem and still returns True.
            newDocument = True
        End Try
    End Function 'newDocument


    ' neu eingetroffenes Dokument in Präsentation soll nach DoRIS eingefügt werden
    Friend Function newDocumentToProcessFile(ByVal activeDocument As Microsoft.Office.Interop.PowerPoint.Presentation, ByVal WFvalues As Hashtable) As Boolean
        ' Works like newDocument but sends only the author and short-description fields, and
        ' passes the caller's WFvalues on to addNewDocumentToProcessFile.
        Dim docKurzinfo As String
        Dim ws As New WebService
        Dim i As Integer
        Dim values As New Collections.Hashtable
        Dim row As DataGridViewRow = Nothing


        ' Without workflow values nothing is saved or uploaded.
        If WFvalues Is Nothing Then
            Return True
        End If

        ' 19.03.2019 Prüfung oder die Datei schon gespeichert ist; ansonst die Datei in der PowerPoint Shape Liste #58
        If activeDocument.Path = "" Then
            Try
                activeDocument.Save()
            Catch ex As Exception

            End Try

            If activeDocument.Path = "" Then
                MsgBox("Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden.", vbInformation, mainModul.header)
                Return True
            End If

        ElseIf Not activeDocument.Saved Then
            activeDocument.Save()
        End If

        ' Unlike the other two methods, the save steps above sit outside this Try, so an exception
        ' from the save in the ElseIf branch reaches the caller instead of the message box.
        Try

928:        Cursor.Current = Cursors.WaitCursor

            ' webservice mit benötigten daten füllen
929:        ws.setUser(DoRISSettings.UserName)
930:        ws.setPass(DoRISSettings.DecPwd)
931:        ws.RootURL = DoRISSettings.Url

            ' evtl. vorherige tmp-datei löschen!
            Try
933:            If tmpFileName.Length > 0 Then
                    If System.IO.File.Exists(tmpFileName) Then
                        System.IO.File.Delete(tmpFileName)
                    End If
                End If
            Catch ex As Exception

            End Try

            ' kopieren für upload
937:        tmpFileName = System.IO.Path.GetTempPath & activeDocument.Name
            ' The upload reads this temp copy, not the presentation object.
            FileCopy(activeDocument.FullName, tmpFileName)

            i = activeDocument.Name.LastIndexOf(".")
            If i > -1 Then
                docKurzinfo = activeDocument.Name.Substring(0, i)
            Else
                docKurzinfo = activeDocument.Name
            End If

            'Standardfelder ausfüllen => zu übergebendes Array fuellen

945:        values.Add("URHEBNAM", DoRISSettings.UserLongName)
947:        values.Add("DOKINH", docKurzinfo)

            ' neues Dokument suchen
949:        Dim msg As String = ws.addNewDocumentToProcessFile(webBrowserMain, values, tmpFileName, WFvalues)
950:        Cursor.Current = Cursors.Default
951:        If Len(msg) > 0 Then
952:
953:            MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & msg, vbCritical, header)
                Return False
            End If
            Return True

        Catch ex1 As Exception
            Dim myErrLine As Integer = Erl()
955:        Cursor.Current = Cursors.Default
957:        MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & myErrLine & vbCrLf & Err.Description, vbCritical, header)

            newDocumentToProcessFile = True
            ' The result is already set to True; Exit Function leaves through the empty Finally.
            Exit Function
        Finally

        End Try
    End Function

    ' Neuen Geschäftsgang anlegen
    Friend Function createNewProcessWithDocument(ByVal activeDocument As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
        ' Makes two server calls. The first uploads the document hidden. The second creates a
        ' process file that is linked to it through two GUIDs and the id returned by the first
        ' call.
        Dim ws As New WebService
        Dim i As Integer
        Dim values As Collections.Hashtable, valuesWV As New Collections.Hashtable
        ' Wvorlage fills FREIDID in both tables and FreiGUID is the document's GUID; both are also
        ' passed to createNewProcessFile, which ties the two calls together.
        Dim Wvorlage As String = ws.GetGUID
        Dim FreiGUID As String = ws.GetGUID
        Dim docKurzinfo As String
        Dim VERFUEGID As String = ""

        Try

            ' 01.04.2019 Prüfung oder die Datei schon gespeichert ist; ansonst die Datei in der PowerPoint Shape Liste #58
            If activeDocument.Path = "" Then
                Try
                    activeDocument.Save()
                Catch ex As Exception

                End Try

                If activeDocument.Path = "" Then
                    MsgBox("Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden.", vbInformation, mainModul.header)
                    Return True
                End If

            ElseIf Not activeDocument.Saved Then
                activeDocument.Save()
            End If

808:        Cursor.Current = Cursors.WaitCursor

            ' webservice mit benötigten daten füllen
809:        ws.setUser(DoRISSettings.UserName)
810:        ws.setPass(DoRISSettings.DecPwd)
811:        ws.RootURL = DoRISSettings.Url

            ' defaultwerte eintasgen
            values = New Collections.Hashtable

            '' Dokumentenkopf
            i = activeDocument.Name.LastIndexOf(".")

            If i > -1 Then
                docKurzinfo = activeDocument.Name.Substring(0, i)
            Else
                docKurzinfo = activeDocument.Name
            End If

918:        values.Add("DOKINH", docKurzinfo)

            'Wiedervorlage erstellen 
940:        values.Add("GUID", FreiGUID)
            ' FREIDID and FREIDNAM point at the new process instead of the user, unlike
            ' newDocument.
            values.Add("FREIANID", DoRISSettings.UserName)
            values.Add("FREIANNA", DoRISSettings.UserLongName)
            values.Add("FREIDID", Wvorlage)
            values.Add("FREIDNAM", "Vorgang")
            values.Add("ACCESS", DoRISSettings.UserName)
            values.Add("URHEBNAM", DoRISSettings.UserLongName)


            ' evtl. vorherige tmp-datei löschen!
            Try
33:             If tmpFileName.Length > 0 Then
                    If System.IO.File.Exists(tmpFileName) Then
                        System.IO.File.Delete(tmpFileName)
                    End If
                End If
            Catch ex As Exception

            End Try

            ' kopieren für upload
37:         tmpFileName = System.IO.Path.GetTempPath & activeDocument.Name
            ' The copy happens after the field table is filled but before the hidden upload that
            ' reads it.
            FileCopy(activeDocument.FullName, tmpFileName)

            'Hochladen des Dokuments an erster Stelle:
949:        Dim retval As String = ws.addNewDocumentToProcessFileHidden(webBrowserMain, values, tmpFileName)
950:        Cursor.Current = Cursors.Default

            ' A numeric reply is taken as the uploaded document's id and kept in VERFUEGID for the
            ' second call. A non-empty, non-numeric reply is an error. An empty reply continues
            ' with VERFUEGID unchanged.
            If IsNumeric(retval) Then
                VERFUEGID = retval
                retval = ""
            Else
                If Len(retval) > 0 Then
952:
953:                MsgBox("Die Verbindung zum Server ist fehlerhaft! Bitte überprüfen Sie Ihre Einstellungen!" & vbCrLf & vbCrLf & "Technische Fehlermeldung: " & vbCrLf & retval, vbCritical, header)
                    Return False
                End If
            End If

            '' Aktenkopf
847:        valuesWV.Add("AKTEINH", docKurzinfo)

            ' The process-file header repeats the release and access fields with the same Wvorlage
            ' GUID, so both records name the same process.
            valuesWV.Add("FREIANID", DoRISSettings.UserName)
            valuesWV.Add("FREIANNA", DoRISSettings.UserLongName)
            valuesWV.Add("FREIDID", Wvorlage)
            valuesWV.Add("FREIDNAM", "Vorgang")
            valuesWV.Add("ACCESS", DoRISSettings.UserName)
            ' Dates are sent as two-digit day, two-digit month and four-digit year separated by
            ' dots, taken from the local clock.
            valuesWV.Add("URHEBAM", Now.ToString("dd.MM.yyyy"))
            valuesWV.Add("URHEBNAM", DoRISSettings.UserLongName)

            valuesWV.Add("ERFAM", Now.ToString("dd.MM.yyyy"))

            '  neues aktenstück suchen'
860:        retval = ws.createNewProcessFile(webBrowserMain, valuesWV, Wvorlage, FreiGUID, VERFUEGID)

            ' Only a numeric reply counts as success; any other reply, including an empty one, is
            ' shown as information and gives False.
            If IsNumeric(retval) Then
                VERFUEGID = retval
                retval = ""
            Else
                MsgBox(retval, vbInformation, mainModul.header)
                Return False
            End If
            Return True

        Catch ex1 As Exception
            ' Same error handling as the other upload methods: the last numeric label and the
            ' error text are shown.
            Dim myErrLine As Integer = Erl()
955:        Cursor.Current = Cursors.Default
957:        MsgBox("Fehler beim Aufruf von SendMailItem" & vbCrLf & vbCrLf & "Technische Fehlermeldung Line: " & myErrLine & vbCrLf & Err.Description, vbCritical, header)

            ' As in the other methods, an exception still ends with True.
            createNewProcessWithDocument = True
        End Try

    End Function

End Class
