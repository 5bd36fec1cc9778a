Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Text.RegularExpressions

''' <summary>
''' Wraps the SOAP1 and PlugIn service proxies and the web client's JSP pages. It reads work lists
''' and deputations, creates documents and process files on the server, uploads file contents, and
''' opens result pages in a separate browser process. RootURL, User and Pass must be set before any
''' call, because every request URL and most credentials are taken from them. The version and title
''' fields cache server answers for the lifetime of the object.
''' </summary>
Class WebService
    ''' <summary>
    ''' Base address passed to getURLSOAP for every service and page URL; getUrl also trims and
    ''' parses it directly.
    ''' </summary>
    Friend RootURL As String
    Dim User As String
    Dim Pass As String
    ''' <summary>
    ''' The three cache fields start empty and are filled by their getters only after a non-empty
    ''' answer, so an empty result is fetched again on the next call.
    ''' </summary>
    Dim DatabaseVersion As String = ""
    Dim WebClientVersion As String = ""
    Dim MainWindowTitle As String = ""
    ''' <summary>
    ''' Both collections are rebuilt by showCurrentProcessFiles. deputies is keyed by user name or
    ''' absentee id and holds the userrefid; deputiesNames is keyed by that userrefid and holds the
    ''' name or id.
    ''' </summary>
    Friend deputies As Collection
    Friend deputiesNames As Collection

    ''' <summary>
    ''' These archive and column names are passed to addNewFile. The Original pair is the default;
    ''' the Image pair replaces it when the file extension matches imageExtensions.
    ''' </summary>
    Dim archiveOriginalName As String = "OrgDir"
    Dim columnOriginalName As String = "ORGDIR"
    Dim archiveImageName As String = "ImageDir"
    Dim columnImageName As String = "RASTDIR"
    ''' <summary>
    ''' Compared case-insensitively with the text after the last dot of the file name; for example
    ''' "scan.PDF" yields "PDF", which matches "pdf".
    ''' </summary>
    Dim imageExtensions() As String = "tif,tiff,pdf,gif,jpg,jpeg".Split(",")
    Dim agentDir As String = "AgentDir"

    ''' <summary>
    ''' The stored user name is used as the login for every SOAP1 query and as the deputy id in
    ''' getMyDeputations.
    ''' </summary>
    Friend Sub setUser(ByVal user As String)
        Me.User = user
    End Sub
    ''' <summary>
    ''' Pass is sent with most queries and is encrypted into the Sec URL parameter; some calls use
    ''' DoRISSettings.DecPwd instead.
    ''' </summary>
    Friend Sub setPass(ByVal pass As String)
        Me.Pass = pass
    End Sub

    ''' <summary>
    ''' Builds an id filter from the caller's userId plus the userrefid of every absentee the
    ''' current user deputizes for, then returns the active work list rows for all of those ids. The
    ''' result is the flat string array of fieldNames values from getQueryResult, with startIndex
    ''' and endIndex passed through for paging. Returns Nothing when no SOAP1 client is available.
    ''' </summary>
    Friend Function showCurrentProcessFiles(ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal fieldNames() As String, ByVal userId As Long) As String()
        Dim WebClientProxy As DoRISOutlookAddIn.SOAP1.SOAP1Service = getSOAP1Client()
        If WebClientProxy Is Nothing Then
            Return Nothing
        End If

        ' The proxy's Url must point at the SOAP1 endpoint under RootURL before any query is sent
        ' through it.
        WebClientProxy.Url = getURLSOAP(Me.RootURL) & "services/SOAP1"

        ' Starts as the caller's id, and each new absentee then adds ",<userrefid>"; for example,
        ' userId 5 with absentees whose userrefids are 12 and 17 gives "5,12,17".
        Dim deputationFilter As New System.Text.StringBuilder
        deputationFilter.Append(userId)

        Dim nextDeputeFieldNames(0) As String
        nextDeputeFieldNames(0) = "userrefid"

        ' The current user is entered first. The Contains test in the loop checks the keys of
        ' deputies, so an absentee listed twice is looked up and added only once.
        deputies = New Collection
        deputiesNames = New Collection
        deputies.Add(DoRISSettings.userRefId, DoRISSettings.UserName)
        deputiesNames.Add(DoRISSettings.UserName, DoRISSettings.userRefId)

        ' Each element is an absentee id returned by the deputations query; empty strings are
        ' skipped.
        Dim deputationOdb() As String = getMyDeputations(Me.User)
        For I As Integer = 0 To deputationOdb.Length - 1
            If deputationOdb(I).Length > 0 Then
                If Not deputies.Contains(deputationOdb(I)) Then
                    ' Looks up the absentee's userrefid. Only the first returned value, result(0),
                    ' is used for the filter and the two collections.
                    Dim nextDeputeQuery As String = "SELECT * FROM users WHERE id:" & deputationOdb(I) & ";"
                    Dim result() As String = WebClientProxy.getQueryResult(Me.User, Me.Pass, nextDeputeQuery, nextDeputeFieldNames, 0, 250)
                    deputationFilter.Append("," & result(0))
                    deputies.Add(result(0), deputationOdb(I))
                    deputiesNames.Add(deputationOdb(I), result(0))
                End If
            End If
        Next

        Dim OrderString As String
        Dim order As String
        ' The configured order is used only when it has more than one character after trimming; an
        ' empty or single-character setting falls back to URHEBAM.
        If DoRISSettings.wfOrder.Trim.Length > 1 Then
            order = DoRISSettings.wfOrder
        Else
            order = "URHEBAM"
        End If
        ' Builds the query in the server's own syntax: a braced group with the VUSERID id list and
        ' VUSTATUS AK, two '#'-prefixed terms for AUSBLEND and GELJN with J, then ORDER BY. For
        ' example, ids "5,12" with the default order give "{VUSERID:5,12;+ VUSTATUS:AK;}
        ' #AUSBLEND:J;#GELJN:J; ORDER BY URHEBAM".
        OrderString = "{VUSERID" & ":" & deputationFilter.ToString() & ";+ " & _
            "VUSTATUS" & ":" & "AK" & ";} " & _
            "#" & "AUSBLEND" & ":" & "J" & ";" & _
            "#" & "GELJN" & ":" & "J" & ";" & _
            " ORDER BY " & order
        Return WebClientProxy.getQueryResult(Me.User, Me.Pass, OrderString, fieldNames, startIndex, endIndex)
    End Function
    ''' <summary>
    ''' Returns the uidAbsentee values of every deputation row where the given id is the deputy,
    ''' with the index range 0 to 100. Returns Nothing when no SOAP1 client is available.
    ''' </summary>
    Friend Function getMyDeputations(ByVal id As String) As String()
        Dim WebClientProxy As DoRISOutlookAddIn.SOAP1.SOAP1Service = getSOAP1Client()
        If WebClientProxy Is Nothing Then
            Return Nothing
        End If

        Dim query As String = "SELECT * FROM deputations WHERE uidDeputy:" & id & ";"
        Dim fieldNames(0) As String
        fieldNames(0) = "uidAbsentee"
        WebClientProxy.Url = mainModul.getURLSOAP(Me.RootURL) & "services/SOAP1"
        Return WebClientProxy.getQueryResult(Me.User, Me.Pass, query, fieldNames, 0, 100)
    End Function
    
    ''' <summary>
    ''' Points the add-in's main browser control at the table page with encrypted credentials, then
    ''' tries to bring the matching browser window to the front. Returns True once navigation has
    ''' been issued. Any error before that shows a message box and leaves the result False.
    ''' </summary>
    Friend Function showDoRISHome(ByVal WebBrowser1 As System.Windows.Forms.WebBrowser) As Boolean
        Dim result As Boolean
         Try
            Dim link As String = getURLSOAP(Me.RootURL) & "af/jsp/doristable.jsp?"

            ' Credentials are formatted as "user=<User>;pass=<Pass>" and encrypted by
            ' crypt.RndCrypt with a fixed key literal. URLEncode then escapes every
            ' non-alphanumeric character of the cipher text.
            Dim secString As String = "user=" & Me.User & ";pass=" & Me.Pass
            secString = crypt.RndCrypt(secString, "CRYPT_KEY_PLACEHOLDER")
            link = link & "Sec=" & URLEncode(secString)

            ' Stays True unless a window of class IEFrame titled "<page title> - Internet
            ' Explorer" already exists. This decides below whether to poll for a new window or
            ' focus the existing one.
            Dim newWindow As Boolean = True

            Dim windowTitleEnding As String = " - Internet Explorer"
            Dim windowClassName As String = "IEFrame"

            ' The title comes from the server page and is cached. When it is Nothing or empty,
            ' both window searches and the whole focus step are skipped.
            Dim mainWindowTitle As String = getMainWindowTitle()
            If mainWindowTitle IsNot Nothing Then
                If mainWindowTitle.Length > 0 Then
                    mainWindowTitle = mainWindowTitle & windowTitleEnding
                    Dim handle As IntPtr = FindWindow(windowClassName, mainWindowTitle)
                    If handle <> IntPtr.Zero Then
                        newWindow = False
                    End If
                End If
            End If

            ' Navigates the shared main browser control with the target name
            ' "DorisOfficeAddInMain". DoEvents then pumps pending messages so navigation can begin
            ' before the window search.
            mainModul.webBrowserMain.Navigate(link, "DorisOfficeAddInMain")
            Application.DoEvents()

            ' Errors while focusing are swallowed here, so a failed focus still leaves the result
            ' True.
            Try
                If mainWindowTitle IsNot Nothing Then
                    If mainWindowTitle.Length > 0 Then
                        ' A newly opened window may not exist yet, so a background thread polls
                        ' for it. For an existing window the handle is looked up again and brought
                        ' forward, with AppActivate by title as a fallback.
                        If newWindow Then
                            Dim oTsk As TaskWebBrowserSupport = New TaskWebBrowserSupport(windowClassName, mainWindowTitle)
                            Dim oThread As New System.Threading.Thread(AddressOf oTsk.SetWindowForegroundAfterFirstStart)
                            oThread.Start()
                        Else
                            Dim handle As IntPtr = FindWindow(windowClassName, mainWindowTitle)
                            If handle <> 0 Then
                                setWindowForeground(handle)
                            Else
                                AppActivate(mainWindowTitle)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
            result = True

        Catch exc As Exception
            MsgBox("Fehler : " & exc.Message)
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Starts iexplore.exe with the url as its argument string in a normal window. Disposing the
    ''' Process object releases only the local handle; the browser keeps running.
    ''' </summary>
    Friend Sub StartNewBrowserPageForeground(ByVal url As String)
        Dim newProcess As System.Diagnostics.Process = New System.Diagnostics.Process()
        Dim newProcessInfo As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo("iexplore.exe")
        newProcessInfo.Arguments = url
        newProcessInfo.WindowStyle = ProcessWindowStyle.Normal
        newProcess.StartInfo = newProcessInfo
        newProcess.Start()
        newProcess.Dispose()
    End Sub


    ''' <summary>
    ''' Opens the web client's new-file page in an external browser via getUrl, then uploads the
    ''' file's bytes through the PlugIn service. The same fresh ticket id appears as STId in the
    ''' page URL and as the first uploadFile argument. Returns "" on success or an error text;
    ''' exceptions also include the current link and stack trace.
    ''' </summary>
    Friend Function addNewDocumentBrowser(ByVal WebBrowser1 As System.Windows.Forms.WebBrowser, ByVal DocValues As Hashtable, ByVal FileName As String) As String
        Dim msg As String = ""
        Dim PlugInProxy As DoRISOutlookAddIn.PlugIn.PlugInService = getPluginClient()
        Dim link As String = ""
        Try
            If PlugInProxy Is Nothing Then
                msg = "Fehler beim Aufruf von SOAP"
            Else
                msg = ""
                ' A 32-character hex ticket, created fresh for each upload.
                Dim SoapTicketId As String = GetGUID()

                link = getUrl(DocValues, SoapTicketId)

                StartNewBrowserPageForeground(link)

                ' Checks the legacy Err object after the browser launch; a nonzero number returns
                ' before the file is read or uploaded.
                If Err.Number <> 0 Then
                    msg = "Init Failure: " & Err.Description
                    Debug.Print("Init Failure: " & Err.Description)
                    Return msg
                End If

                ' The whole file is read into memory. A missing or locked file throws, and the
                ' catch turns that into the returned message.
                Dim FileContents() As Byte = System.IO.File.ReadAllBytes(FileName)

                link = getURLSOAP(Me.RootURL)
                link = link & "services/PlugIn?wsdl"
                ' The PlugIn endpoint is set to the WSDL address under RootURL just before the
                ' upload.
                PlugInProxy.Url() = link

                Debug.Print(PlugInProxy.uploadFile(SoapTicketId, FileName, FileContents))
            End If
        Catch ex As Exception
            msg = ex.Message & vbCrLf & link & vbCrLf & ex.StackTrace
        End Try

        Return msg
    End Function
    ''' <summary>
    ''' Every character except ASCII letters and digits becomes "%" plus the last two hex digits of
    ''' its Asc code. Letters are tested in upper case, so lower-case letters pass unchanged. For
    ''' example, "a b" gives "a%20b", and Hex$ 10 ("A") is padded to "%0A". Asc uses the ANSI code
    ''' page, so in Windows-1252 'ü' (252) becomes %FC.
    ''' </summary>
    Private Function URLEncode(ByVal input_url As String) As String
        Dim input_char As String
        URLEncode = ""
        Dim max_length As Integer = Len(input_url)
        For I As Integer = 1 To max_length
            input_char = Mid$(input_url, I, 1)
            If InStr("0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ", UCase$(input_char)) = 0 Then _
                input_char = "%" & Right$("0" & Hex$(Asc(input_char)), 2)
            URLEncode = URLEncode & input_char
        Next I
    End Function
    ''' <summary>
    ''' Produces 32 upper-case hex characters by removing the hyphens from a new GUID.
    ''' </summary>
    Friend Function GetGUID() As String
        Dim uuid As String = System.Guid.NewGuid.ToString()
        Return uuid.Replace("-", "").ToUpper
    End Function
    ''' <summary>
    ''' Works like addNewDocumentBrowser, but first appends process-file fields from WFvalues to the
    ''' new-file URL. It fetches AKTEINH from the process row when WFvalues lacks it and adds either
    ''' explicit release fields or copy instructions. Returns "" when WFvalues is Nothing, or an
    ''' error text when there is no PlugIn client.
    ''' </summary>
    Friend Function addNewDocumentToProcessFile(ByVal WebBrowser1 As System.Windows.Forms.WebBrowser, ByVal DocValues As Hashtable, ByVal FileName As String, ByVal WFvalues As Hashtable) As String
        Dim WebClientProxy As DoRISOutlookAddIn.SOAP1.SOAP1Service = getSOAP1Client()
        Dim SoapTicketId As String = ""
        Dim FileContents() As Byte
        Dim PlugInProxy As DoRISOutlookAddIn.PlugIn.PlugInService = getPluginClient()
        Dim parameters As New System.Text.StringBuilder
        ' The GUID sent as NewDocGUID is independent of the SoapTicketId used to match the upload.
        Dim GUIDNewDoc As String = GetGUID()
        Dim msg As String = ""
        Try
            If PlugInProxy Is Nothing Then
                Return "Fehler beim Aufruf von SOAP"
            End If
            If WFvalues Is Nothing Then
                Return ""
            End If
            msg = ""
            SoapTicketId = GetGUID()

            Dim link As String = getUrl(DocValues, SoapTicketId)

            ' A Hashtable returns Nothing for a missing key, and VB compares Nothing as equal to
            ' "". Both missing and empty values therefore skip the parameter in this block and in
            ' the blocks that follow.
            If WFvalues("GZ1") <> "" Then
                If WFvalues.ContainsKey("GZ1") Then
                    parameters.Append("&GZ1=" & URLEncode(CStr(WFvalues("GZ1"))))
                End If
            End If
            If WFvalues("AZ") <> "" Then
                If WFvalues.ContainsKey("AZ") Then
                    parameters.Append("&AZ=" & URLEncode(CStr(WFvalues("AZ"))))
                End If
            End If
            If WFvalues("GZ2") <> "" Then
                If WFvalues.ContainsKey("GZ2") Then
                    parameters.Append("&GZ2=" & URLEncode(CStr(WFvalues("GZ2"))))
                End If
            End If
            If WFvalues("GZ3") <> "" Then
                If WFvalues.ContainsKey("GZ3") Then
                    parameters.Append("&GZ3=" & URLEncode(CStr(WFvalues("GZ3"))))
                End If
            End If
            If WFvalues("GZLFDNR") <> "" Then
                If WFvalues.ContainsKey("GZLFDNR") Then
                    parameters.Append("&GZLFDNR=" & URLEncode(CStr(WFvalues("GZLFDNR"))))
                End If
            End If
            If WFvalues("GZAKTE") <> "" Then
                If WFvalues.ContainsKey("GZAKTE") Then
                    parameters.Append("&GZAKTE=" & URLEncode(CStr(WFvalues("GZAKTE"))))
                End If
            End If
           
            If WFvalues("GZJAHR") <> "" Then
                If WFvalues.ContainsKey("GZJAHR") Then
                    parameters.Append("&GZJAHR=" & URLEncode(CStr(WFvalues("GZJAHR"))))
                End If
            End If
            If WFvalues("GUID") <> "" Then
                If WFvalues.ContainsKey("GUID") Then
                    parameters.Append("&GUID=" & URLEncode(CStr(WFvalues("GUID"))))
                End If
            End If
            ' When AKTEINH is empty or missing, it is read from the row named by ROWNUMBER. It is
            ' appended only when that value is not numeric, and lookup failures are swallowed so
            ' the page still opens without it.
            If WFvalues("AKTEINH") <> "" Then
                parameters.Append("&AKTEINH=" & URLEncode(CStr(WFvalues("AKTEINH"))))
            Else
                Try
                    Dim fieldNames(1) As String
                    Dim NewQuery As String = "ROWNUMBER:" & WFvalues("ROWNUMBER") & ";"
                    ' Shrinks the array to one element, so the lookup asks only for AKTEINH.
                    ReDim fieldNames(0)
                    fieldNames(0) = "AKTEINH"

                    ' This lookup authenticates with DoRISSettings.DecPwd rather than Pass.
                    Dim results() As String = WebClientProxy.getQueryResult(Me.User, DoRISSettings.DecPwd, NewQuery, fieldNames, 0, 100)
                    If Not IsNumeric(results(0)) Then
                        parameters.Append("&AKTEINH=" & URLEncode(results(0)))
                    End If
                Catch Exc As Exception
                End Try
            End If

            If WFvalues("DOKINH") <> "" Then
                If WFvalues.ContainsKey("DOKINH") Then
                    parameters.Append("&DOKINH=" & URLEncode(CStr(WFvalues("DOKINH"))))
                End If
            End If
            If WFvalues("ACCESS") <> "" Then
                If WFvalues.ContainsKey("ACCESS") Then
                    parameters.Append("&ACCESS=" & URLEncode(CStr(WFvalues("ACCESS"))))
                End If
            End If

            If WFvalues("URHEBAM") <> "" Then
                If WFvalues.ContainsKey("URHEBAM") Then
                    parameters.Append("&URHEBAM=" & URLEncode(CStr(WFvalues("URHEBAM"))))
                End If
            End If

            ' A non-empty FREIDID copies all four release fields directly. Otherwise CPSRC names
            ' the source row as "ROWNUMBER:<n>;" with the colon escaped as %3A, and CPDST lists
            ' the four field names separated by %2C, which is an escaped comma.
            If WFvalues("FREIDID") <> "" Then
                parameters.Append("&FREIDID=" & URLEncode(CStr(WFvalues("FREIDID"))))
                parameters.Append("&FREIANID=" & URLEncode(CStr(WFvalues("FREIANID"))))
                parameters.Append("&FREIANNA=" & URLEncode(CStr(WFvalues("FREIANNA"))))
                parameters.Append("&FREIDNAM=" & URLEncode(CStr(WFvalues("FREIDNAM"))))
            Else
                parameters.Append("&CPSRC=ROWNUMBER%3A" & URLEncode(CStr(WFvalues("ROWNUMBER"))) & ";")
                parameters.Append("&CPDST=FREIDNAM%2CFREIDID%2CFREIANNA%2CFREIANID")
            End If
            link = link & parameters.ToString

            ' NewDocGUIDROW carries the process row number. A missing ROWNUMBER only shows a
            ' message, and the page still opens.
            If WFvalues.ContainsKey("ROWNUMBER") Then
                link = link & "&NewDocGUIDROW=" & URLEncode(CStr(WFvalues("ROWNUMBER")))
            Else
                MsgBox("Fehler")
            End If

            link = link & "&NewDocGUID=" & URLEncode(GUIDNewDoc)

            ' Launches the page before the upload, so the browser may request the ticket while the
            ' bytes are still being sent.
            StartNewBrowserPageForeground(link)

            If Err.Number <> 0 Then
                msg = "Init Failure: " & Err.Description
                Debug.Print("Init Failure: " & Err.Description)
                Return msg
            End If

            FileContents = System.IO.File.ReadAllBytes(FileName)
            link = getURLSOAP(Me.RootURL)
            link = link & "services/PlugIn?wsdl"
            PlugInProxy.Url() = link
            Debug.Print(PlugInProxy.uploadFile(SoapTicketId, FileName, FileContents))

            ' After the upload, reads id and vdocu of the process row. Failures here are
            ' swallowed. A missing SOAP1 client returns Nothing from the whole method even though
            ' the upload has already been made.
            Try
                Dim ret As String()
                Dim fields(1) As String
                fields(0) = "id"
                fields(1) = "vdocu"
                If WebClientProxy Is Nothing Then
                    Return Nothing
                End If


                WebClientProxy.Url = getURLSOAP(Me.RootURL) & "services/SOAP1"
                Dim fieldsQuery As String = "rownumber:" & WFvalues("ROWNUMBER") & ";"
                ret = WebClientProxy.getQueryResult(Me.User, Me.Pass, fieldsQuery, fields, 0, 1)
                If ret.Length = 2 Then
                End If
            Catch exc As Exception

            End Try
        Catch ex As Exception
            ' Any earlier exception is reported through the legacy Err object's description.
            msg = Err.Description
        End Try

        Return msg
    End Function

    ''' <summary>
    ''' Creates a document and its file on the server without a browser. It copies the known keys
    ''' from DocValues with defaults, picks the archive by file extension, calls addNewFile, and
    ''' then finds the new row by GUID. Returns the row number, an error text, or "" when DocValues
    ''' is Nothing.
    ''' </summary>
    Friend Function addNewDocumentToProcessFileHidden(ByVal WebBrowser1 As System.Windows.Forms.WebBrowser, ByVal DocValues As Hashtable, ByVal FileName As String) As String
        Dim WebClientProxy As DoRISOutlookAddIn.SOAP1.SOAP1Service = getSOAP1Client()
        Dim result As String = ""
        Dim NewFileValues As New Hashtable
        ' Used as the GUID whenever DocValues has none. The guid query below applies the same
        ' rule, so it looks up the row just stored.
        Dim GUIDNewDoc As String = GetGUID()
        Try
            If DocValues Is Nothing Then
                Return ""
            End If
            result = ""
            If DocValues("GZ1") <> "" Then
                If DocValues.ContainsKey("GZ1") Then
                    NewFileValues.Add("GZ1", DocValues("GZ1"))
                End If
            End If
            If DocValues("AZ") <> "" Then
                If DocValues.ContainsKey("AZ") Then
                    NewFileValues.Add("AZ", DocValues("AZ"))
                End If
            End If
            If DocValues("GZ2") <> "" Then
                If DocValues.ContainsKey("GZ2") Then
                    NewFileValues.Add("GZ2", DocValues("GZ2"))
                End If
            End If
            If DocValues("GZ3") <> "" Then
                If DocValues.ContainsKey("GZ3") Then
                    NewFileValues.Add("GZ3", DocValues("GZ3"))
                End If
            End If
            If DocValues("GZLFDNR") <> "" Then
                If DocValues.ContainsKey("GZLFDNR") Then
                    NewFileValues.Add("GZLFDNR", DocValues("GZLFDNR"))
                End If
            End If
            If DocValues("GZAKTE") <> "" Then
                If DocValues.ContainsKey("GZAKTE") Then
                    NewFileValues.Add("GZAKTE", DocValues("GZAKTE"))
                End If
            End If
          
            If DocValues("GZJAHR") <> "" Then
                If DocValues.ContainsKey("GZJAHR") Then
                    NewFileValues.Add("GZJAHR", DocValues("GZJAHR"))
                End If
            End If
            If DocValues("GUID") <> "" Then
                If DocValues.ContainsKey("GUID") Then
                    NewFileValues.Add("GUID", DocValues("GUID"))
                End If
            Else
                NewFileValues.Add("GUID", GUIDNewDoc)
            End If
            ' TEMPLATE, TYP and GELJN fall back to DocumentTypeDD, "Schriftstück" and "N" when
            ' missing or empty.
            If DocValues("TEMPLATE") <> "" Then
                If DocValues.ContainsKey("TEMPLATE") Then
                    NewFileValues.Add("TEMPLATE", DocValues("TEMPLATE"))
                End If
            Else
                NewFileValues.Add("TEMPLATE", DoRISSettings.DocumentTypeDD)
            End If
            If DocValues("TYP") <> "" Then
                If DocValues.ContainsKey("TYP") Then
                    NewFileValues.Add("TYP", DocValues("TYP"))
                End If
            Else
                NewFileValues.Add("TYP", "Schriftstück")
            End If
            If DocValues("GELJN") <> "" Then
                If DocValues.ContainsKey("GELJN") Then
                    NewFileValues.Add("GELJN", DocValues("GELJN"))
                End If
            Else
                NewFileValues.Add("GELJN", "N")
            End If
            If DocValues("DOKINH") <> "" Then
                If DocValues.ContainsKey("DOKINH") Then
                    NewFileValues.Add("DOKINH", DocValues("DOKINH"))
                End If
            End If
            ' When AKTEINH is absent, DOKINH is used for it as well, if present.
            If DocValues("AKTEINH") <> "" Then
                If DocValues.ContainsKey("AKTEINH") Then
                    NewFileValues.Add("AKTEINH", DocValues("AKTEINH"))
                End If
            Else
                If DocValues("DOKINH") <> "" Then
                    If DocValues.ContainsKey("DOKINH") Then
                        NewFileValues.Add("AKTEINH", DocValues("DOKINH"))
                    End If
                End If
            End If
            If DocValues("ACCESS") <> "" Then
                If DocValues.ContainsKey("ACCESS") Then
                    NewFileValues.Add("ACCESS", DocValues("ACCESS"))
                End If
            End If
            If DocValues("URHEBAM") <> "" Then
                If DocValues.ContainsKey("URHEBAM") Then
                    NewFileValues.Add("URHEBAM", DocValues("URHEBAM"))
                End If
            End If
            If DocValues("URHEBNAM") <> "" Then
                If DocValues.ContainsKey("URHEBNAM") Then
                    NewFileValues.Add("URHEBNAM", DocValues("URHEBNAM"))
                End If
            End If
            ' A trailing ";" is appended, so "ABC" is stored as "ABC;".
            If DocValues("VDOCU") <> "" Then
                If DocValues.ContainsKey("VDOCU") Then
                    NewFileValues.Add("VDOCU", DocValues("VDOCU") + ";")
                End If
            End If

            ' The four release fields are copied only when FREIDID is non-empty; a missing
            ' companion key gives a Nothing value.
            If DocValues("FREIDID") <> "" Then
                NewFileValues.Add("FREIDID", DocValues("FREIDID"))
                NewFileValues.Add("FREIANID", DocValues("FREIANID"))
                NewFileValues.Add("FREIANNA", DocValues("FREIANNA"))
                NewFileValues.Add("FREIDNAM", DocValues("FREIDNAM"))
            End If
            ' AddIfNotContains keeps any value already copied from DocValues. For example,
            ' URHEBNAM is filled from UserLongName only when DocValues did not supply one. Dates
            ' use "dd.MM.yyyy" and times use 24-hour "HH:mm".
            AddIfNotContains(NewFileValues, "ERSTAM", Now.ToString("dd.MM.yyyy"))
            AddIfNotContains(NewFileValues, "ERSTUM", Now.ToString("HH:mm"))

            AddIfNotContains(NewFileValues, "ERSTNAME", DoRISSettings.UserLongName)
            AddIfNotContains(NewFileValues, "ERSTID", DoRISSettings.UserName)
            AddIfNotContains(NewFileValues, "URHEBNAM", DoRISSettings.UserLongName)
            AddIfNotContains(NewFileValues, "ERFAM", Now.ToString("dd.MM.yyyy"))
            AddIfNotContains(NewFileValues, "TEXTJN", "N")
            AddIfNotContains(NewFileValues, "PAPERJN", "N")
            AddIfNotContains(NewFileValues, "RASTSCJN", "N")

            WebClientProxy.Url = getURLSOAP(Me.RootURL) & "services/SOAP1"
            Dim archiveName As String = archiveOriginalName
            Dim columnName As String = columnOriginalName

            Dim fileExtension As String = ""
            ' An extension is taken only when a dot exists after the first character; for example
            ' "letter.docx" gives "docx", while ".pdf" or a name with no dot gives "".
            If FileName.LastIndexOf(".") > 0 Then
                fileExtension = FileName.Substring(FileName.LastIndexOf(".") + 1)
            End If

            ' The defaults mark the file as an original. The first image match flips both flags,
            ' switches to the image archive and column, and stops the loop.
            AddOverride(NewFileValues, "ORGJN", "J")
            AddOverride(NewFileValues, "RASTJN", "N")

            For I As Integer = 0 To imageExtensions.Length - 1
                If fileExtension.ToLower = imageExtensions(I).ToLower Then
                    archiveName = archiveImageName
                    columnName = columnImageName
                    AddOverride(NewFileValues, "ORGJN", "N")
                    AddOverride(NewFileValues, "RASTJN", "J")
                    Exit For
                End If
            Next

            ' The whole file is read into memory before the upload; a read failure ends in the
            ' catch.
            Dim FileContents() As Byte = System.IO.File.ReadAllBytes(FileName)

            ' Keys and Values of an unchanged Hashtable enumerate in matching order, so
            ' keyArray(i) pairs with valueArray(i). An empty table gives arrays of length zero.
            Dim keyArray((NewFileValues.Count - 1)) As String
            Dim valueArray((NewFileValues.Count - 1)) As String
            NewFileValues.Keys.CopyTo(keyArray, 0)
            NewFileValues.Values.CopyTo(valueArray, 0)

            ' The return value of addNewFile is not checked here; success is judged by whether the
            ' guid query finds a numeric row number.
            WebClientProxy.addNewFile(DoRISSettings.UserName, DoRISSettings.DecPwd, keyArray, valueArray, archiveName, columnName, FileName, FileContents)

            Dim newQuery As String
            If DocValues("GUID") <> "" Then
                newQuery = "  guid :" & CStr(DocValues("GUID")) & ";"
            Else
                newQuery = "  guid :" & GUIDNewDoc & ";"
            End If


            Dim fieldNames(0) As String
            fieldNames(0) = "rownumber"


            ' The first value must be numeric to count as success. An empty result array throws,
            ' and the catch returns Err.Description.
            Dim AllResults() As String = WebClientProxy.getQueryResult(Me.User, DoRISSettings.DecPwd, newQuery, fieldNames, 0, 100)
            Dim rownumberString As String = AllResults(0)

            If IsNumeric(rownumberString) Then
                result = rownumberString
            Else
                result = "Fehler beim Speichern eines neuen Vorgangs"
            End If

        Catch ex As Exception
            result = Err.Description
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Opens the document view of a row in an external browser with extra query text in param. Sec
    ''' credentials are added only when the web client version can be read and compares at least
    ''' equal to "7.0.32 Revision 1.571". Any error in that check leaves the link without Sec.
    ''' </summary>
    Private Sub openDocumentInBrowser(ByVal rownumber As String, ByVal param As String, ByVal WebBrowser1 As System.Windows.Forms.WebBrowser)
        Dim link As String = getURLSOAP(Me.RootURL)
        link = link & "af/jsp/dorisaction.jsp?isUnlocked=true&View=Document&RowNumber=" & rownumber
        link = link & param
        Try
            Dim wcVersion As String = getWebClientVersion()
            If wcVersion.Length > 0 Then
                Dim croVersion As Integer = compareWebClientVersion(wcVersion, "7.0.32 Revision 1.571")
                If croVersion >= 0 Then
                    Dim secString As String = "user=" & User & ";pass=" & Pass
                    secString = crypt.RndCrypt(secString, "CRYPT_KEY_PLACEHOLDER")
                    link = link & "&Sec=" & URLEncode(secString)
                End If
            End If

        Catch ex As Exception

        End Try
        StartNewBrowserPageForeground(link)
    End Sub
    

    ''' <summary>
    ''' Fills defaults into the caller's WfValues, which is changed in place, and stores a new
    ''' process with addNew. It finds the new row through processGuid and opens it in the browser
    ''' with the document row as WfAddDocument. Returns the row number or an error text. docGuid
    ''' must not be Nothing, because it is trimmed; a blank value skips VDOCS.
    ''' </summary>
    Friend Function createNewProcessFile(ByVal WebBrowser1 As System.Windows.Forms.WebBrowser, ByVal WfValues As Hashtable, ByVal processGuid As String, ByVal docGuid As String, ByVal docRownumber As String) As String
        Dim WebClientProxy As DoRISOutlookAddIn.SOAP1.SOAP1Service = getSOAP1Client()
        Dim result As String = ""
        Dim ReturnString As String = ""
        Try
            Dim msg As String = ""

            AddIfNotContains(WfValues, "ERSTAM", Now.ToString("dd.MM.yyyy"))
            AddIfNotContains(WfValues, "ERSTUM", Now.ToString("HH:mm"))

            AddIfNotContains(WfValues, "ERSTNAME", DoRISSettings.UserLongName)
            AddIfNotContains(WfValues, "ERSTID", DoRISSettings.UserName)
            AddIfNotContains(WfValues, "GUID", processGuid)
            AddIfNotContains(WfValues, "TEMPLATE", DoRISSettings.DocumentTypeDV)
            AddIfNotContains(WfValues, "TYP", "Vorgang")
            AddIfNotContains(WfValues, "GELJN", "N")
            AddIfNotContains(WfValues, "VERSIGJN", "N")
            AddIfNotContains(WfValues, "AUSBLEND", "N")
            AddIfNotContains(WfValues, "VSTATUS", "Eingabe")
            If docGuid.Trim <> "" Then
                AddIfNotContains(WfValues, "VDOCS", docGuid)
            End If
            WebClientProxy.Url = getURLSOAP(Me.RootURL) & "services/SOAP1"

            ' The same pairing rule applies: Keys and Values of the unchanged table enumerate in
            ' matching order.
            Dim keyArray((WfValues.Count - 1)) As String
            Dim valueArray((WfValues.Count - 1)) As String
            WfValues.Keys.CopyTo(keyArray, 0)
            WfValues.Values.CopyTo(valueArray, 0)

            If WebClientProxy.addNew(DoRISSettings.UserName, DoRISSettings.DecPwd, keyArray, valueArray) Then
                Dim newQuery As String = "  guid :" & processGuid & ";"
                Dim fieldNames(0) As String
                fieldNames(0) = "rownumber"
                ' Looks up the new row through processGuid, so the stored GUID must be that value
                ' for the lookup to find it.
                Dim AllResults() As String = WebClientProxy.getQueryResult(Me.User, DoRISSettings.DecPwd, newQuery, fieldNames, 0, 100)
                Dim rownumberString As String = AllResults(0)
                If Not IsNumeric(rownumberString) Then
                    Return "Fehler beim Speichern eines neuen Vorgangs. Return : " + AllResults(0)
                End If

                ' For example, docRownumber "42" gives "&WfAddDocument=RowNumber%3D42", because
                ' URLEncode escapes '=' as %3D.
                Dim param As String = "&WfAddDocument=" & URLEncode("RowNumber=" & docRownumber)
                openDocumentInBrowser(rownumberString, param, WebBrowser1)

                Return rownumberString
            Else
                Return "Fehler beim Speichern eines neuen Vorgangs"
            End If

        Catch ex As Exception
            Return Err.Description + vbCrLf + ex.StackTrace
        End Try

    End Function

    ''' <summary>
    ''' Turns RootURL into a dorisaction.jsp request for a new file. It adds default View, Command,
    ''' RowNumber and NewDocType parameters unless they are present, fills the %SENDERNAME% and
    ''' %SUBJECT% placeholders, and appends all other DocValues pairs, the encrypted credentials and
    ''' the ticket. For example, a root with no page and no trailing slash becomes
    ''' "&lt;root&gt;/af/jsp/dorisaction.jsp?View=Toolbar&amp;Command=NewFile&amp;RowNumber=0&amp;NewDocType=&lt;DocumentTypeDD&gt;"
    ''' before the pairs are added.
    ''' </summary>
    Private Function getUrl(ByVal DocValues As Hashtable, ByVal SoapTicketId As String) As String
        Dim url As String = Me.RootURL.Trim
        Dim index As Integer = url.IndexOf("af/jsp/dorisaction.jsp", StringComparison.CurrentCultureIgnoreCase)
        If index = -1 Then
            index = url.IndexOf("af/jsp/doristable.jsp", StringComparison.CurrentCultureIgnoreCase)
            If index = -1 Then
                If Not url.EndsWith("/") Then
                    url = url & "/"
                End If
                url = url & "af/jsp/dorisaction.jsp"
            Else
                ' CompareMethod.Text makes the page-name swap case-insensitive.
                url = Replace(url, "doristable.jsp", "dorisaction.jsp", , , CompareMethod.Text)
            End If
        End If
        ' Ensures exactly one separator before the defaults: "?" when there is no query yet,
        ' otherwise a trailing "&".
        If url.IndexOf("?") = -1 Then
            url = url & "?"
        Else
            If Not url.EndsWith("&") Then
                url = url & "&"
            End If
        End If
        If url.IndexOf("View=", StringComparison.CurrentCultureIgnoreCase) = -1 Then
            url = url & "View=Toolbar&"
        End If
        If url.IndexOf("Command=", StringComparison.CurrentCultureIgnoreCase) = -1 Then

            url = url & "Command=NewFile&"
        End If
        If url.IndexOf("RowNumber=", StringComparison.CurrentCultureIgnoreCase) = -1 Then

            url = url & "RowNumber=0&"
        End If
        If url.IndexOf("NewDocType=", StringComparison.CurrentCultureIgnoreCase) = -1 Then

            url = url & "NewDocType=" & DoRISSettings.DocumentTypeDD
        End If
        ' The placeholders are replaced with the encoded SENDERNAME and SUBJECT values. The loop
        ' below skips those two keys so they are not appended twice.
        If url.IndexOf("%SENDERNAME%", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            url = Replace(url, "%SENDERNAME%", URLEncode(CStr(DocValues("SENDERNAME"))), , , CompareMethod.Text)
        End If
        If url.IndexOf("%SUBJECT%", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            url = Replace(url, "%SUBJECT%", URLEncode(CStr(DocValues("SUBJECT"))), , , CompareMethod.Text)
        End If

        ' Each remaining key and value is encoded and appended as "&key=value", in the Hashtable's
        ' enumeration order.
        For Each Doc As String In DocValues.Keys
            If Doc <> "SENDERNAME" And Doc <> "SUBJECT" Then
                url = url & "&" & URLEncode(Doc) & "=" & URLEncode(CStr(DocValues(Doc)))
            End If
        Next

        ' Collapses the "&&" formed where a default parameter ending in "&" meets an appended
        ' "&key" pair. Encoded values hold no raw '&', so only separators are affected, and a
        ' trailing "&" is then dropped.
        url = url.Replace("&&", "&")
        If url.EndsWith("&") Then
            url = url.Substring(0, url.Length - 1)
        End If


        Dim secString As String = "user=" & User & ";pass=" & Pass
        secString = crypt.RndCrypt(secString, "CRYPT_KEY_PLACEHOLDER")

        ' Sec and STId are always the last two parameters.
        url = url & "&Sec=" & URLEncode(secString) & "&STId=" & URLEncode(SoapTicketId)
        Return url
    End Function

    ''' <summary>
    ''' Links a document GUID to the process row given by WFvalues("ROWNUMBER") by inserting a
    ''' subwfdocs row through a raw JDBC statement. The SQL dialect is chosen from the database
    ''' version. Returns False when there is no client or ROWNUMBER is not a whole number; otherwise
    ''' it returns True whatever the statement does.
    ''' </summary>
    Friend Function joinDocumentToProcess(ByVal GUIDDoc As String, ByVal WFvalues As Hashtable) As Boolean
        Dim fieldNames() As String
        Dim deltaVDocu As String


        Dim WebClientProxy As DoRISOutlookAddIn.SOAP1.SOAP1Service = getSOAP1Client()

        ReDim fieldNames(0)
        fieldNames(0) = "vdocs"

        Dim enc As System.Text.Encoding = System.Text.Encoding.Default
        If WebClientProxy Is Nothing Then
            Return False
        End If

        WebClientProxy.Url = getURLSOAP(Me.RootURL) & "services/SOAP1"
        ReDim fieldNames(0)

        Dim rowId As Long
        ' Parsing into a Long means only digits and a sign can reach the SQL text through rowId.
        If Not Long.TryParse(CStr(WFvalues("ROWNUMBER")), rowId) Then
            Return False
        End If
        ' Doubling single quotes keeps the GUID inside the quoted SQL literal. The dialect choice
        ' below calls isPGSConn and isADOConn, and each may trigger the version probe when nothing
        ' is cached.
        Dim safeGuidDoc As String = Replace(GUIDDoc, "'", "''")

        'Neues SQL für subworkflow-Dokumente
        'Wenn ROWNUMBER im zugehörigen Feld liegt:
        If isPGSConn() Then
            'PostgreSQL
            deltaVDocu = "BEGIN; " & _
                "Insert into subwfdocs(rowid, vdocs) values(" & rowId & ", '" & safeGuidDoc & "'); " & _
                "COMMIT;"
        ElseIf isADOConn() Then
            'MS SQL Server
            deltaVDocu = "Insert into subwfdocs(rowid, vdocs) " & _
                "OUTPUT INSERTED.id " & _
                "values(" & rowId & ", '" & safeGuidDoc & "'); " & _
                "COMMIT"
        Else
            'win35db und Oracle
            deltaVDocu = "Insert into subwfdocs(ROWNUMBERID, VDOCS) values(" & rowId & ", '" & safeGuidDoc & "')"
        End If

        ' Names "id" as the field to read back, which the SQL Server form returns through OUTPUT
        ' INSERTED.id.
        fieldNames(0) = "id"

        WebClientProxy.getJDBCQueryResult(Me.User, Me.Pass, deltaVDocu, fieldNames, -1, -1)

        Return True
    End Function

    ''' <summary>
    ''' Creates a document with its file directly on the server and copies process fields from
    ''' WFvalues. On success it opens the new document in the browser. Returns a two-element array:
    ''' index 0 holds the row number or "-1", and index 1 holds the new GUID, or "-1" if the failure
    ''' came before it. The caller's DocValues is changed in place.
    ''' </summary>
    Friend Function createNewDocument(ByVal WebBrowser1 As System.Windows.Forms.WebBrowser, ByVal DocValues As Hashtable, ByVal WFvalues As Hashtable, ByVal FileName As String) As String()
        Dim WebClientProxy As DoRISOutlookAddIn.SOAP1.SOAP1Service = getSOAP1Client()
        Dim FileContents() As Byte
        Dim returnArray(1) As String
        Dim I As Integer
        ' Integer -1 is converted to the string "-1", which marks each slot as not yet filled.
        returnArray(0) = -1
        returnArray(1) = -1
        Try
            ' A separate instance is created only to call GetGUID, which uses no instance state.
            Dim NewWebService As New WebService
            Dim NewGuid As String = NewWebService.GetGUID()
            returnArray(1) = NewGuid

            AddIfNotContains(DocValues, "ERSTAM", Now.ToString("dd.MM.yyyy"))
            AddIfNotContains(DocValues, "ERSTUM", Now.ToString("HH:mm"))
            AddIfNotContains(DocValues, "ERSTNAME", DoRISSettings.UserLongName)
            AddIfNotContains(DocValues, "ERSTID", DoRISSettings.UserName)
            AddIfNotContains(DocValues, "ERFAM", Now.ToString("dd.MM.yyyy"))
            AddIfNotContains(DocValues, "URHEBAM", Now.ToString("dd.MM.yyyy"))
            AddIfNotContains(DocValues, "GUID", NewGuid)
            AddIfNotContains(DocValues, "TEMPLATE", DoRISSettings.DocumentTypeDD)
            AddIfNotContains(DocValues, "TYP", "Schriftstück")
            AddIfNotContains(DocValues, "GELJN", "N")
            AddIfNotContains(DocValues, "TEXTJN", "N")
            AddIfNotContains(DocValues, "PAPERJN", "N")
            AddIfNotContains(DocValues, "RASTSCJN", "N")

            ' Fields that are missing or empty in WFvalues leave DocValues unchanged; non-empty
            ' ones overwrite it.
            If WFvalues("GZ1") <> "" Then
                If WFvalues.ContainsKey("GZ1") Then
                    AddOverride(DocValues, "GZ1", CStr(WFvalues("GZ1")))
                End If
            End If
            If WFvalues("AZ") <> "" Then
                If WFvalues.ContainsKey("AZ") Then
                    AddOverride(DocValues, "AZ", CStr(WFvalues("AZ")))
                End If
            End If
            If WFvalues("GZ2") <> "" Then
                If WFvalues.ContainsKey("GZ2") Then
                    AddOverride(DocValues, "GZ2", CStr(WFvalues("GZ2")))
                End If
            End If
            If WFvalues("GZ3") <> "" Then
                If WFvalues.ContainsKey("GZ3") Then
                    AddOverride(DocValues, "GZ3", CStr(WFvalues("GZ3")))
                End If
            End If
            If WFvalues("GZLFDNR") <> "" Then
                If WFvalues.ContainsKey("GZLFDNR") Then
                    AddOverride(DocValues, "GZLFDNR", CStr(WFvalues("GZLFDNR")))
                End If
            End If
            If WFvalues("GZAKTE") <> "" Then
                If WFvalues.ContainsKey("GZAKTE") Then
                    AddOverride(DocValues, "GZAKTE", CStr(WFvalues("GZAKTE")))
                End If
            End If
            If WFvalues("GZJAHR") <> "" Then
                If WFvalues.ContainsKey("GZJAHR") Then
                    AddOverride(DocValues, "GZJAHR", CStr(WFvalues("GZJAHR")))
                End If
            End If
            If WFvalues("DOKINH") <> "" Then
                If WFvalues.ContainsKey("DOKINH") Then
                    AddOverride(DocValues, "DOKINH", CStr(WFvalues("DOKINH")))
                End If
            End If
            If WFvalues("ACCESS") <> "" Then
                If WFvalues.ContainsKey("ACCESS") Then
                    AddOverride(DocValues, "ACCESS", CStr(WFvalues("ACCESS")))
                End If
            End If
            'Cross and Grant block
            AddOverride(DocValues, "FREIDID", CStr(WFvalues("FREIDID")))
            ' Together with FREIDID above, the four release fields are overwritten from WFvalues
            ' unconditionally, so a key missing there replaces any value DocValues had.
            AddOverride(DocValues, "FREIANID", CStr(WFvalues("FREIANID")))
            AddOverride(DocValues, "FREIANNA", CStr(WFvalues("FREIANNA")))
            AddOverride(DocValues, "FREIDNAM", CStr(WFvalues("FREIDNAM")))
    
            WebClientProxy.Url = getURLSOAP(Me.RootURL) & "services/SOAP1"

            Dim archiveName As String = archiveOriginalName
            Dim columnName As String = columnOriginalName

            Dim fileExtension As String = ""
            If FileName.LastIndexOf(".") > 0 Then
                fileExtension = FileName.Substring(FileName.LastIndexOf(".") + 1)
            End If

            ' Same extension rule as the hidden upload: original flags by default, image flags and
            ' archive on the first match.
            AddOverride(DocValues, "ORGJN", "J")
            AddOverride(DocValues, "RASTJN", "N")

            For I = 0 To imageExtensions.Length - 1
                If fileExtension.ToLower() = imageExtensions(I).ToLower Then
                    archiveName = archiveImageName
                    columnName = columnImageName
                    AddOverride(DocValues, "ORGJN", "N")
                    AddOverride(DocValues, "RASTJN", "J")
                    Exit For
                End If
            Next

            FileContents = System.IO.File.ReadAllBytes(FileName)

            Dim keyArray((DocValues.Count - 1)) As String
            Dim valueArray((DocValues.Count - 1)) As String
            DocValues.Keys.CopyTo(keyArray, 0)
            DocValues.Values.CopyTo(valueArray, 0)

            ' Only a successful addNewFile leads to the row lookup and the browser. A failure
            ' returns the GUID with row "-1".
            If WebClientProxy.addNewFile(DoRISSettings.UserName, DoRISSettings.DecPwd, keyArray, valueArray, archiveName, columnName, FileName, FileContents) Then
                Dim newQuery As String = "  guid :" & NewGuid & ";"
                Dim fieldNames(0) As String
                fieldNames(0) = "rownumber"
                Dim AllResults() As String = WebClientProxy.getQueryResult(Me.User, DoRISSettings.DecPwd, newQuery, fieldNames, 0, 100)
                Dim rownumberString As String = AllResults(0)
                ' A non-numeric lookup result returns with index 0 still "-1", even though the
                ' file was stored.
                If Not IsNumeric(rownumberString) Then
                    Return returnArray
                End If
                returnArray(0) = rownumberString
                'nach Doris Web Client wechseln
                Dim sb As New System.Text.StringBuilder

                ' Unlike openDocumentInBrowser, this link always carries Sec, with no version
                ' check.
                Dim link As String = getURLSOAP(Me.RootURL)
                link = link & "af/jsp/dorisaction.jsp?isUnlocked=true&View=Document&RowNumber=" & rownumberString
                Dim secString As String = "user=" & User & ";pass=" & Pass
                secString = crypt.RndCrypt(secString, "CRYPT_KEY_PLACEHOLDER")
                link = link & "&Sec=" & URLEncode(secString)
                StartNewBrowserPageForeground(link)

                Return returnArray
            End If
            Return returnArray

        Catch Ex As Exception


            ' The error is shown in a message box, and the array is returned as far as it was
            ' filled.
            MsgBox(Err.Description + vbCrLf + Ex.StackTrace)
            Return returnArray
        End Try
    End Function

    ''' <summary>
    ''' Tries three version queries in order and stops at the first whose first value is non-blank.
    ''' The values are joined with spaces and cached. Each failing query is swallowed. Returns ""
    ''' when none succeeds, and the probe then runs again on the next call.
    ''' </summary>
    Friend Function getDatabaseVersion() As String
        If DatabaseVersion.Length > 0 Then
            Return DatabaseVersion
        End If

        Dim WebClientProxy As DoRISOutlookAddIn.SOAP1.SOAP1Service = getSOAP1Client()
        If WebClientProxy Is Nothing Then
            Return False
        End If
        WebClientProxy.Url = getURLSOAP(Me.RootURL) & "services/SOAP1"
        Dim dbVersionQuery(3) As String

        dbVersionQuery(0) = "select version();"
        dbVersionQuery(1) = "Select @@version As version"
        dbVersionQuery(2) = "SELECT * FROM product_component_version"


        Dim returnField(0) As String
        returnField(0) = "version"
        Dim returnFieldOracle(1) As String
        returnFieldOracle(0) = "VERSION"
        returnFieldOracle(1) = "PRODUCT"

        Dim AllResults() As String
        For I As Integer = 0 To 2
            Try
                If I = 2 Then
                    ' The third query asks for both VERSION and PRODUCT, up to index 10, so the
                    ' joined text includes the PRODUCT column for isORAConn's substring test.
                    AllResults = WebClientProxy.getJDBCQueryResult(Me.User, Me.Pass, dbVersionQuery(I), returnFieldOracle, 0, 10)
                Else
                    AllResults = WebClientProxy.getJDBCQueryResult(Me.User, Me.Pass, dbVersionQuery(I), returnField, 0, 1)
                End If

                If Trim(AllResults(0)).Length > 0 Then
                    DatabaseVersion = Join(AllResults, " ")
                    Exit For
                End If
            Catch Exc As Exception

            End Try


        Next


        Return DatabaseVersion


    End Function
    ''' <summary>
    ''' Each of these three tests is a case-sensitive substring search in the cached version text,
    ''' and each may trigger the probe when the cache is empty.
    ''' </summary>
    Friend Function isADOConn() As Boolean
        Dim version As String = getDatabaseVersion()
        Return version.IndexOf("SQL Server") >= 0
    End Function
    Friend Function isPGSConn() As Boolean
        Dim version As String = getDatabaseVersion()
        Return version.IndexOf("PostgreSQL") >= 0
    End Function
    Friend Function isORAConn() As Boolean
        Dim version As String = getDatabaseVersion()
        Return version.IndexOf("Oracle") >= 0
    End Function

    ''' <summary>
    ''' Fetches the table page and caches the first regex match as the version. On a fetch failure
    ''' or no match it returns "" and tries again next time. "[0-9]{0,2}[7-9]" accepts one to three
    ''' digits ending in 7, 8 or 9. Since '.' does not match a newline by default, the greedy ".*"
    ''' keeps the match within one line.
    ''' </summary>
    Friend Function getWebClientVersion() As String
        If WebClientVersion.Length > 0 Then
            Return WebClientVersion
        End If

        Try
            'Suchen nach 7.0.32 Revision 1.571 (erster Stern ist mindestens ein Leerzeichen)
            Dim versionPattern As String = "[0-9]{0,2}[7-9]\.[0-9]{1,3}\.[0-9]{1,4}.*Rev.*[0-9]{1,4}\.[0-9]{1,5}"
            Dim link As String = getURLSOAP(Me.RootURL)
            link = link + "af/jsp/doristable.jsp"
            Dim content As String = GetHTMLPage(link)

            Dim oMatch As Match
            oMatch = Regex.Match(content, versionPattern)
            If oMatch.Success Then
                WebClientVersion = oMatch.Value
            End If
        Catch exc As Exception

        End Try

        Return WebClientVersion

    End Function

    ''' <summary>
    ''' Takes the text between &lt;title&gt; tags, ignoring case and across line breaks, trims it
    ''' and caches it. A trailing "Anmeldung" or "Sign In" is removed, so for example "Web Client
    ''' Anmeldung" becomes "Web Client". The greedy group runs to the last &lt;/title&gt; in the
    ''' page.
    ''' </summary>
    Friend Function getMainWindowTitle() As String
        If MainWindowTitle.Length > 0 Then
            Return MainWindowTitle
        End If
        Try
            Dim titlePattern As String = "(?is)<title>(.*)</title>"
            Dim link As String = getURLSOAP(Me.RootURL)
            link = link + "af/jsp/doristable.jsp"
            Dim content As String = GetHTMLPage(link)

            Dim oMatch As Match
            oMatch = Regex.Match(content, titlePattern)

            If oMatch.Success Then
                If oMatch.Groups.Count >= 2 Then
                    MainWindowTitle = oMatch.Groups(1).Value.Trim
                    If MainWindowTitle.EndsWith("Anmeldung") Then
                        MainWindowTitle = MainWindowTitle.Substring(0, MainWindowTitle.Length - "Anmeldung".Length).Trim
                    ElseIf MainWindowTitle.EndsWith("Sign In") Then
                        MainWindowTitle = MainWindowTitle.Substring(0, MainWindowTitle.Length - "Sign In".Length).Trim
                    End If
                End If

            End If
        Catch exc As Exception

        End Try

        Return MainWindowTitle

    End Function

    ''' <summary>
    ''' Returns 1, 0 or -1 by comparing the dotted version part first and the revision part only on
    ''' a tie. For example, "7.0.33 Revision 1.2" against "7.0.32 Revision 1.571" gives 1 because 33
    ''' &gt; 32. A string that does not match leaves empty slices, and CInt of an empty part throws,
    ''' so callers must catch.
    ''' </summary>
    Friend Function compareWebClientVersion(ByVal version1 As String, ByVal version2 As String) As Integer
        Dim firstSlice1 As String = ""
        Dim firstSlice2 As String = ""
        Dim secondSlice1 As String = ""
        Dim secondSlice2 As String = ""
        Dim versionPattern As String = "([0-9]{0,2}[7-9]\.[0-9]{1,3}\.[0-9]{1,4})(.*Rev.*)([0-9]{1,4}\.[0-9]{1,5})"
        Dim oMatch As Match
        Dim result As Integer
        oMatch = Regex.Match(version1, versionPattern)
        If oMatch.Success Then
            If oMatch.Groups.Count >= 4 Then
                firstSlice1 = oMatch.Groups(1).Value
                secondSlice1 = oMatch.Groups(3).Value
            End If
        End If
        oMatch = Regex.Match(version2, versionPattern)
        If oMatch.Success Then
            If oMatch.Groups.Count >= 4 Then
                firstSlice2 = oMatch.Groups(1).Value
                secondSlice2 = oMatch.Groups(3).Value
            End If
        End If

        result = compareDotGroup(firstSlice1, firstSlice2)
        If result <> 0 Then
            Return result
        End If

        result = compareDotGroup(secondSlice1, secondSlice2)
        Return result

    End Function

    ''' <summary>
    ''' Compares parts numerically, left to right. When group1 has more parts than group2, the
    ''' result is -1. When group1 is a shorter prefix, the result is 0; for example "1.5.2" against
    ''' "1.5" gives -1, and "1.5" against "1.5.2" gives 0.
    ''' </summary>
    Private Function compareDotGroup(ByVal group1 As String, ByVal group2 As String) As Integer
        Dim firstSplit() As String = group1.Split(".")
        Dim secondSplit() As String = group2.Split(".")
        For I As Integer = 0 To firstSplit.Length - 1
            If secondSplit.Length > I Then
                If CInt(firstSplit(I)) > CInt(secondSplit(I)) Then
                    Return 1
                ElseIf CInt(firstSplit(I)) = CInt(secondSplit(I)) Then
                    Continue For
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        Next

        Return 0

    End Function


    ''' <summary>
    ''' Sends a GET with a 120-second timeout and reads the body as UTF-8. Any error returns "", so
    ''' the regex callers simply find no match.
    ''' </summary>
    Private Function GetHTMLPage(ByVal URL As String) As String
        Try

            Dim req As System.Net.WebRequest
            req = System.Net.WebRequest.Create(URL)

            req.Method = "GET"

            req.Timeout = 120000


            Dim resp As System.Net.WebResponse
            resp = req.GetResponse()
            ' Disposing the response closes it and its stream when reading throws as well.
            Using resp


                Dim sr As New System.IO.StreamReader(resp.GetResponseStream(), System.Text.Encoding.UTF8)

                Dim RetString As String
                RetString = sr.ReadToEnd()


                sr.Close()


                resp.Close()
                Return RetString
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Replaces any existing value; AddIfNotContains below keeps an existing value instead.
    ''' </summary>
    Private Sub AddOverride(ByVal table As Hashtable, ByVal Key As String, ByVal Value As String)
        If table.ContainsKey(Key) Then
            table.Remove(Key)
        End If
        table.Add(Key, Value)
    End Sub

    Private Sub AddIfNotContains(ByVal table As Hashtable, ByVal Key As String, ByVal Value As String)

        If Not table.ContainsKey(Key) Then
            table.Add(Key, Value)
        End If

    End Sub

    ''' <summary>
    ''' Runs on its own thread to focus a browser window that may appear only after a short while.
    ''' </summary>
    Friend Class TaskWebBrowserSupport
        ''
        '' Helper klasse zum Setzen des Fokus auf ein Fenster.
        ''
        Dim ClassName As String
        Dim WindowName As String
        Friend Sub New(ByVal ClassName As String, ByVal WindowName As String)
            Me.ClassName = ClassName
            Me.WindowName = WindowName
        End Sub
        ''' <summary>
        ''' Polls FindWindow up to 30 times at 100 ms intervals, so it waits about three seconds. It
        ''' then focuses the handle, or falls back to AppActivate by title. Exceptions are swallowed
        ''' so the thread ends quietly.
        ''' </summary>
        Friend Sub SetWindowForegroundAfterFirstStart()
            Try
                Dim handle As IntPtr = IntPtr.Zero
                For I As Integer = 0 To 29
                    handle = FindWindow(ClassName, WindowName)
                    If handle <> IntPtr.Zero Then
                        Exit For
                    End If
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(100)
                Next
                If handle <> 0 Then
                    setWindowForeground(handle)
                Else
                    AppActivate(WindowName)
                End If
            Catch

            End Try
        End Sub

    End Class

End Class
