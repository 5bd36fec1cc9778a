Imports DoRISOutlookAddIn.DoRISSettings
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

Module DoRISSettings
#Region "user proeprties declaration"
    ''' <summary>
    ''' Module-level fields hold the add-in's state for the whole session: loadSettings fills them
    ''' from the registry, and fetchMyUserData and fetchMyWFView overwrite some of them with server
    ''' data and then write those values back to the registry.
    ''' </summary>
    Friend UserName As String = ""
    Friend UserLongName As String = ""
    Friend Password As String = ""
    Friend userRefId As String = ""
    Friend DecPwd As String = ""
    Friend Url As String = ""
    Friend DocumentTypeDD As String = "DD"
    Friend DocumentTypeDV As String = ""
    Friend userGroup As String = ""
    Friend Licence As String = ""
    Friend FunctionRefId As String = ""
    ''' <summary>
    ''' Starts as True so that the first loadSettings call can reach the server fetch; loadSettings
    ''' later sets it from DocumentTypeDV, so every later call uses the value from the previous
    ''' load.
    ''' </summary>
    Friend hasWF As Boolean = True
    Friend hasDoc As Boolean = True
    ''' <summary>
    ''' The four wf fields are comma-separated lists; the registry defaults give six row fields, six
    ''' captions, one order field and five sizes.
    ''' </summary>
    Friend wfRow As String
    Friend wfCaption As String
    Friend wfOrder As String
    Friend wfSize As String
    Friend proxyAdress As String = ""
    Friend proxyPort As String = ""
    ''' <summary>
    ''' The proxy flags are kept as the strings "True"/"False" (the registry default for
    ''' ProxyAvailable is lowercase "false"), so any code that compares them must match that text,
    ''' not a Boolean.
    ''' </summary>
    Friend proxyAvailable As String = "False"
    Friend proxyUsername As String = ""
    Friend proxyPasswordCod As String = ""
    Friend proxyWinAuth As String = "False"
    Friend proxyNetAuth As String = "False"
    Friend proxyDomain As String = ""
    Friend proxyURI As String = ""
    Friend showSettingsButton As String = "True"
    Friend showLoginScreen As String = "False"
    Friend loginRegistered As Boolean = False
#End Region

#Region "User settings"
    ''' <summary>
    ''' get the user prperties from the registry
    ''' </summary>
    ''' <param name="fetchDoRISData"></param>
    ''' <param name="showFrmProp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function loadSettings(fetchDoRISData As Boolean, showFrmProp As Boolean) As Boolean
        Try
            showLoginScreen = GetSetting("MIRES Outlook AddIn", "Application", "ShowLoginScreen", "False")
5:              UserName = GetSetting("MIRES Outlook AddIn", "Application", "UserName", "")
6:              Password = GetSetting("MIRES Outlook AddIn", "Application", "Password", "")
            ' DecPwd is only derived when a password is stored, so with an empty Password it keeps
            ' whatever value it already had; DecPwd, not Password, is what the server calls get.
            If Password <> "" Then DecPwd = RndCrypt(Password, "DoRIS/MIRES")
            Url = GetSetting("MIRES Outlook AddIn", "Application", "URL", "")
            Url = Url.Replace("\", "/")
            If Not Url.EndsWith("/") Then Url += "/"
            If showFrmProp Then
                ' Uses Or rather than OrElse, so all three lengths are tested; any empty value
                ' opens the properties form and stops loading with False.
                If UserName.Length = 0 Or Password.Length = 0 Or Url.Length = 0 Then
                    connectMain.showFrmProp()
                    Return False
                End If
            End If

            ' hasWF here is the value left from the previous load (or True on the first call),
            ' because it is only recomputed further down; the server is asked only when no
            ' UserRefId is cached and the caller allowed fetching.
            If hasWF Then
                userRefId = GetSetting("MIRES Outlook AddIn", "Application", "UserRefId", "")
                If fetchDoRISData Then
                    If userRefId = "" Then
                        ' A False result aborts the whole load, but loadUserSettingsFromDoRIS
                        ' returns True whenever its input checks pass and nothing throws, even if
                        ' the fetch itself failed.
                        If Not loadUserSettingsFromDoRIS(UserName, DecPwd, Url) Then
                            Return False
                        End If
                    End If
                End If
            End If

            UserLongName = GetSetting("MIRES Outlook AddIn", "Application", "UserLongName", "")
            userGroup = GetSetting("MIRES Outlook AddIn", "Application", "UserGroup", "")
            ' Read again after the optional fetch so that a UserRefId just saved by
            ' fetchMyUserData is picked up; the "-1" default for FunctionRefId is what
            ' fetchMyWFView puts into its query if no function was ever stored.
            userRefId = GetSetting("MIRES Outlook AddIn", "Application", "UserRefId", "")
            FunctionRefId = GetSetting("MIRES Outlook AddIn", "Application", "FunctionRefId", "-1")

            DocumentTypeDD = GetSetting("MIRES Outlook AddIn", "Application", "DocumentType", "DD")
            DocumentTypeDV = GetSetting("MIRES Outlook AddIn", "Application", "DocumentTypeDV", "")
            ' An empty stored DocumentType is treated like a missing one, so DocumentTypeDD is
            ' never left empty.
            If DocumentTypeDD = "" Then
                DocumentTypeDD = "DD"
            End If
            ' A non-empty DocumentTypeDV is what switches the workflow features on for the next
            ' call.
            If DocumentTypeDV = "" Then
                hasWF = False
            Else
                hasWF = True
            End If
            Licence = GetSetting("MIRES Outlook AddIn", "Application", "Licence", "")

            wfRow = GetSetting("MIRES Outlook AddIn", "Application", "wfRow", "ERFAM,AKTEINH,VSTATUS,URHEBNAM,GZAKTE,ROWNUMBER")
            wfCaption = GetSetting("MIRES Outlook AddIn", "Application", "wfCaption", "Datum,Vorgangsinhalt,Status,Einreicher,GZ,Rownumber")
            wfOrder = GetSetting("MIRES Outlook AddIn", "Application", "wfOrder", "URHEBAM")
            wfSize = GetSetting("MIRES Outlook AddIn", "Application", "wfSize", "1150,3590,1150,1150,1150")

            proxyAdress = GetSetting("MIRES Outlook AddIn", "Application", "ProxyAdress", "")
            proxyPort = GetSetting("MIRES Outlook AddIn", "Application", "ProxyPort", "")
            proxyAvailable = GetSetting("MIRES Outlook AddIn", "Application", "ProxyAvailable", "false")
            proxyUsername = GetSetting("MIRES Outlook AddIn", "Application", "ProxyUserName", "")
            proxyWinAuth = GetSetting("MIRES Outlook AddIn", "Application", "ProxyWinAuth", "False")
            proxyNetAuth = GetSetting("MIRES Outlook AddIn", "Application", "ProxyNetAuth", "False")
            proxyDomain = GetSetting("MIRES Outlook AddIn", "Application", "ProxyDomain", "")
            proxyPasswordCod = GetSetting("MIRES Outlook AddIn", "Application", "ProxyPassword", "")
            proxyURI = GetSetting("MIRES Outlook AddIn", "Application", "ProxyURI", "")
            showSettingsButton = GetSetting("MIRES Outlook AddIn", "Application", "ShowSettingsButton", "True")
            Return True
        Catch ex As Exception
            ' Any exception while reading settings is shown to the user and reported as a failed
            ' load rather than rethrown.
            MsgBox("Fehler in Zeile 60: " & ex.Message, MsgBoxStyle.Information, header)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' load user information from DoRIS
    ''' </summary>
    ''' <param name="userName"></param>
    ''' <param name="encodedPassWord"></param>
    ''' <param name="url"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function loadUserSettingsFromDoRIS(userName As String, encodedPassWord As String, url As String) As Boolean
        ' Both fetch helpers are run from here, and fetchMyWFView has no handler of its own, so
        ' its exceptions land in this Catch.
        Try
            ' abort if data ain't complete/correct
            If userName.Trim.Length = 0 Or encodedPassWord.Trim.Length = 0 Then
                MsgBox("Anmeldedaten nicht komplett", MsgBoxStyle.Information, header)
                Return False
            End If

            If url.Trim.Length = 0 Then
                MsgBox("URL nicht vorhanden", MsgBoxStyle.Information, header)
                Return False
            End If

            ' The "fetchMyUserData" registry value is cleared first and set to "ok" only when both
            ' user data and the view were fetched, so it records whether the last fetch fully
            ' succeeded.
            SaveSetting("MIRES Outlook AddIn", "Application", "fetchMyUserData", "")
            ' try to get the user informations
            If fetchMyUserData(userName, encodedPassWord, url) Then
                ' try to get WF-Views, if success set registry to true
                If fetchMyWFView(userName, encodedPassWord, url) <> -1 Then
                    ' everything fetched, save to registry
                    SaveSetting("MIRES Outlook AddIn", "Application", "fetchMyUserData", "ok")
                End If
            End If
            ' Reached whether or not the fetches succeeded; callers that need to know must read
            ' the "fetchMyUserData" registry flag.
            Return True
        Catch ex As Exception
            ' The inner exception message is appended when present, which is where SOAP/transport
            ' causes usually appear.
            If ex.InnerException Is Nothing Then
                MsgBox("Fehler beim Laden der DoRIS Settings" & vbNewLine & ex.Message, MsgBoxStyle.Information, header)
            Else
                MsgBox("Fehler beim Laden der DoRIS Settings" & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, MsgBoxStyle.Information, header)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' fetch user properties from doris and write them to registry
    ''' </summary>
    ''' <param name="user"></param>
    ''' <param name="Password"></param>
    ''' <param name="url"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fetchMyUserData(user As String, Password As String, url As String) As Boolean
        ' Must run before fetchMyWFView, because that query uses the userRefId and FunctionRefId
        ' this method sets.
        Dim SOAP1 As SOAP1.SOAP1Service = getSOAP1Client()
        Dim query As String = ""
        Dim eachPropertyRes() As String
        Dim fields() As String
        Dim newURI As String
        Try

            If SOAP1 Is Nothing Then Return False

            If SOAP1 Is Nothing Then
                Return False
            End If

            ' fetch user information
            query = "SELECT * FROM users WHERE id:""" & user & """;"
            fields = {"userrefid", "function", "Name"}

            newURI = getURLSOAP(url)
            SOAP1.Url = newURI & "services/SOAP1"
            ' The result is a flat array of field values in the order of fields, so indexes 0, 1
            ' and 2 are userrefid, function and Name.
            eachPropertyRes = SOAP1.getQueryResult(user, Password, query, fields, 0, 10)

            ' Fewer than three values means no usable user record, and nothing is stored.
            If eachPropertyRes.Length < 3 Then
                MsgBox("Fehler beim Laden der Benutzereinstellungen" & vbNewLine & _
                       "in der Abfrage:" & query & vbNewLine & _
                       "Korrigieren Sie die Verbindungsinformation, oder laden Sie die Benutzereinstellungen über die Schaltfläche ""Benutzereinstellungen laden"" erneut.", MsgBoxStyle.Information, header)
                Return False
            End If

            ' The module fields are updated and saved to the registry before the second query, so
            ' they keep these values even if the function lookup below fails.
            userRefId = eachPropertyRes(0).Trim
            userGroup = eachPropertyRes(1).Trim
            UserLongName = eachPropertyRes(2).Trim

            SaveSetting("MIRES Outlook AddIn", "Application", "UserRefId", userRefId)
            SaveSetting("MIRES Outlook AddIn", "Application", "UserGroup", userGroup)
            SaveSetting("MIRES Outlook AddIn", "Application", "UserLongName", UserLongName)

            ' now fetch functionrefid
            query = "SELECT * FROM usersfunctions WHERE function:""" & eachPropertyRes(1) & """;"
            ' ReDim gives a two-slot array, and only the first slot, functionrefid, is filled.
            ReDim fields(1)
            fields(0) = "functionrefid"
            eachPropertyRes = SOAP1.getQueryResult(user, Password, query, fields, 0, 10)

            ' An empty result array makes the index throw, and the Catch then shows the same
            ' message; a non-numeric value is also rejected, leaving the old FunctionRefId in
            ' place.
            If Not IsNumeric(eachPropertyRes(0)) Then
                MsgBox("Fehler beim Laden der Benutzereinstellungen" & vbNewLine & _
                       "in der Abfrage:" & query & vbNewLine & _
                       "Korrigieren Sie die Verbindungsinformation, oder laden Sie die Benutzereinstellungen über die Schaltfläche ""Benutzereinstellungen laden"" erneut.", MsgBoxStyle.Information, header)
                Return False
            End If

            ' Kept untrimmed in memory but saved trimmed, so the value differs until the next
            ' loadSettings.
            FunctionRefId = eachPropertyRes(0)
            SaveSetting("MIRES Outlook AddIn", "Application", "FunctionRefId", FunctionRefId.Trim)

            Return True
        Catch ex As Exception
            MsgBox("Fehler beim Laden der Benutzereinstellungen" & vbNewLine & _
                   "in der Abfrage:" & query & vbNewLine & _
                   "Korrigieren Sie die Verbindungsinformation, oder laden Sie die Benutzereinstellungen über die Schaltfläche ""Benutzereinstellungen laden"" erneut.", MsgBoxStyle.Information, header)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' get the wf-view-properties from DoRIS
    ''' </summary>
    ''' <param name="user"></param>
    ''' <param name="Password"></param>
    ''' <param name="url"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fetchMyWFView(ByVal user As String, ByVal Password As String, ByVal url As String) As Long
        ' Returns -1 on failure and 0 otherwise; when the end is reached the default 0 is
        ' returned, and the caller only tests for -1.
        Dim SOAP1 As SOAP1.SOAP1Service = getSOAP1Client()
        Dim query As String
        Dim eachElementRes() As String
        Dim fields() As String
        Dim IDs As String = ""
        Dim bezeichnungen As String = ""
        Dim elementName As String
        Dim elementids As String
        Dim elementFunctionRefIds As String
        Dim elementUserRefIds As String
        Dim eachElementId() As String
        Dim elementValues As String
        Dim eachElementValue() As String
        Dim eachElementUserRefId() As String
        Dim eachElementFunctionRefId() As String
        Dim elementUserRefId As String
        Dim elementFunctionRefId As String
        Dim col As New Collection
        Dim newURI As String

        If SOAP1 Is Nothing Then Return -1

        query = "SELECT * FROM usersallelements WHERE elementsubcat:ResultlistWF;"
        fields = {"id", "elementname"}

        newURI = getURLSOAP(url)
        SOAP1.Url = newURI & "services/SOAP1"
        ' The result is read as pairs (id, elementname), so fewer than two values means no view
        ' element is defined.
        eachElementRes = SOAP1.getQueryResult(user, Password, query, fields, 0, 10)

        If eachElementRes.Length < 2 Then
            MsgBox("Fehler beim Laden der DoRIS Settings" & vbNewLine & "Abfrage:" & query, MsgBoxStyle.Information, header)
            Return -1
        End If

        ' Each pair goes into col keyed by id so names can be looked up later; IDs becomes a comma
        ' list, e.g. {"7","row","8","caption"} gives IDs "7,8". A repeated id makes Collection.Add
        ' throw.
        For i As Integer = 0 To eachElementRes.Length - 1 Step +2
            col.Add(eachElementRes(i + 1), eachElementRes(i))
            IDs &= "," & eachElementRes(i)
        Next
        IDs = IDs.Substring(1)

        ' build query
        fields = {"elementid", "elementvalue", "userrefid", "functionrefid"}
        ' Picks element values for these ids that belong either to the user's function or to the
        ' user, so both levels can come back.
        query = "SELECT * FROM userselements WHERE elementid: " & IDs & "; +(functionrefid:" & FunctionRefId & ";,userrefid:" _
        & userRefId & "; )"

        eachElementRes = SOAP1.getQueryResult(user, Password, query, fields, 0, 10)
        ' No view of the user or their function: the view in the settings stays.
        If eachElementRes.Length < 4 Then Return 0

        elementids = ""
        elementValues = ""
        elementUserRefIds = ""
        elementFunctionRefIds = ""
        ' Each record is four values, so the loop body advances i three times and the For step
        ' adds the fourth.
        For i As Integer = 0 To eachElementRes.Length - 1
            elementids &= "," & eachElementRes(i)
            i += 1
            ' Values are joined with ";" because a value is itself a comma list such as
            ' "ERFAM,AKTEINH"; joining with "," would break it apart when split.
            elementValues &= ";" & eachElementRes(i)
            i += 1
            elementUserRefIds &= "," & eachElementRes(i)
            i += 1
            elementFunctionRefIds &= "," & eachElementRes(i)
        Next
        elementids = elementids.Substring(1)
        elementValues = elementValues.Substring(1)
        elementUserRefIds = elementUserRefIds.Substring(1)
        elementFunctionRefIds = elementFunctionRefIds.Substring(1)

        ' Cleared before the loop, so any element kind missing from the result is saved as empty
        ' rather than keeping the old setting.
        wfRow = ""
        wfCaption = ""
        wfOrder = ""
        wfSize = ""
        eachElementId = elementids.Split(",")
        eachElementValue = elementValues.Split(";")
        eachElementUserRefId = elementUserRefIds.Split(",")
        eachElementFunctionRefId = elementFunctionRefIds.Split(",")
        For i As Integer = 0 To eachElementId.Length - 1
            elementUserRefId = eachElementUserRefId(i)
            elementFunctionRefId = eachElementFunctionRefId(i)
            ' An id that is not in col makes the Collection lookup throw, and the exception
            ' propagates to the caller.
            elementName = col(eachElementId(i)).ToString.ToUpper
            If elementName = "ROW" Then
                ' A row owned by the user always wins; other rows only fill an empty slot.
                ' Example: function row then user row, the user value replaces it; user row then
                ' function row, the function row is skipped because the slot is no longer empty.
                If elementUserRefId = userRefId Then
                    wfRow = eachElementValue(i)
                Else
                    If wfRow = "" Then wfRow = eachElementValue(i)
                End If
            ElseIf elementName = "CAPTION" Then
                If elementUserRefId = userRefId Then
                    wfCaption = eachElementValue(i)
                Else
                    If wfCaption = "" Then wfCaption = eachElementValue(i)
                End If
            ElseIf elementName = "ORDER" Then
                If elementUserRefId = userRefId Then
                    wfOrder = eachElementValue(i)
                Else
                    If wfOrder = "" Then wfOrder = eachElementValue(i)
                End If
            ElseIf elementName = "SIZE" Then
                If elementUserRefId = userRefId Then
                    wfSize = eachElementValue(i)
                Else
                    If wfSize = "" Then wfSize = eachElementValue(i)
                End If
            ElseIf elementName = "CAPTION_EN" Then
            End If
        Next

        ' Only the registry copies are trimmed; the module fields keep the raw server text until
        ' the next loadSettings.
        SaveSetting("MIRES Outlook AddIn", "Application", "wfRow", wfRow.Trim)
        SaveSetting("MIRES Outlook AddIn", "Application", "wfCaption", wfCaption.Trim)
        SaveSetting("MIRES Outlook AddIn", "Application", "wfOrder", wfOrder.Trim)
        SaveSetting("MIRES Outlook AddIn", "Application", "wfSize", wfSize.Trim)
    End Function
#End Region

End Module
