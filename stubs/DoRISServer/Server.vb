' Stand-in for the DoRIS server: services/SOAP1 (getQueryResult, addNew, addNewFile), services/PlugIn
' (uploadFile) and the web client's pages af/jsp/doristable.jsp and af/jsp/dorisaction.jsp, under any
' path prefix, on tables loaded from a plain text file. New records live in memory.
'   mono DoRISServer.exe [port] [data file]
Imports System.Net
Imports System.Text.RegularExpressions

Public Class Server
    Private Const SoapEnvelope As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const Version As String = "7.0.40 Revision 1.600"
    Private ReadOnly listener As New HttpListener
    Private ReadOnly pages As New Dictionary(Of String, Dictionary(Of String, String))
    Private ReadOnly uploads As New Dictionary(Of String, Byte())

    Public ReadOnly Tables As New Dictionary(Of String, List(Of Dictionary(Of String, String)))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>The file of each record that has one, by its ROWNUMBER.</summary>
    Public ReadOnly Files As New Dictionary(Of String, Byte())

    Public Shared Sub Main(ByVal args() As String)
        Dim server As New Server(If(args.Length > 1, args(1), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "doris-data.txt")))
        server.Start(If(args.Length > 0, CInt(args(0)), 8080))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub New(ByVal dataFile As String)
        Dim rows As List(Of Dictionary(Of String, String)) = Nothing
        Dim fields() As String = Nothing
        For Each line As String In IO.File.ReadAllLines(dataFile)
            If line.Trim = "" OrElse line.StartsWith("#") Then Continue For
            If line.StartsWith("[") Then
                rows = New List(Of Dictionary(Of String, String))
                Tables(line.Trim("["c, "]"c)) = rows
                fields = Nothing
            ElseIf fields Is Nothing Then
                fields = line.Split("|"c)
            Else
                Dim values() As String = line.Split("|"c)
                rows.Add(Enumerable.Range(0, fields.Length).ToDictionary(Function(i) fields(i), Function(i) values(i), StringComparer.OrdinalIgnoreCase))
            End If
        Next
    End Sub

    Public Sub Start(ByVal port As Integer)
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Console.WriteLine("DoRIS server stand-in on http://localhost:" & port & "/")
        listener.BeginGetContext(AddressOf Accept, Nothing)
    End Sub

    Public Sub [Stop]()
        listener.Close()
    End Sub

    Private Sub Accept(ByVal result As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = listener.EndGetContext(result)
        Catch ex As Exception When TypeOf ex Is HttpListenerException OrElse TypeOf ex Is ObjectDisposedException
            Return
        End Try
        listener.BeginGetContext(AddressOf Accept, Nothing)
        Answer(context)
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Console.WriteLine(request.HttpMethod & " " & request.RawUrl)
        Dim path As String = request.Url.AbsolutePath
        Dim status As Integer = 200
        Dim contentType As String = "text/html; charset=utf-8"
        Dim reply As String
        Try
            SyncLock Tables
                If path.EndsWith("/services/SOAP1") OrElse path.EndsWith("/services/PlugIn") Then
                    contentType = "text/xml; charset=utf-8"
                    Using reader As New IO.StreamReader(request.InputStream)
                        reply = Soap(XDocument.Parse(reader.ReadToEnd()))
                    End Using
                ElseIf path.EndsWith("/af/jsp/doristable.jsp") Then
                    reply = "<html><head><title>DoRIS Webclient Anmeldung</title></head><body><h1>DoRIS</h1><p>Version " & Version & "</p></body></html>"
                ElseIf path.EndsWith("/af/jsp/dorisaction.jsp") Then
                    reply = Action(Parameters(request.Url.Query))
                Else
                    status = 404
                    reply = "<html><body>Nicht gefunden: " & WebUtility.HtmlEncode(path) & "</body></html>"
                End If
            End SyncLock
        Catch ex As Exception
            status = 500
            contentType = "text/xml; charset=utf-8"
            reply = Envelope("<soapenv:Fault><faultcode>soapenv:Server</faultcode><faultstring>" & WebUtility.HtmlEncode(ex.Message) & "</faultstring></soapenv:Fault>")
            Console.WriteLine("  Fehler: " & ex.Message)
        End Try
        Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(reply)
        context.Response.StatusCode = status
        context.Response.ContentType = contentType
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ''' <summary>The query parameters, decoded as the add-in encodes them: %XX is one byte of Latin-1.</summary>
    Private Shared Function Parameters(ByVal query As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each pair As String In query.TrimStart("?"c).Split("&"c)
            Dim equals As Integer = pair.IndexOf("=")
            If equals < 1 Then Continue For
            result(Decode(pair.Substring(0, equals))) = Decode(pair.Substring(equals + 1))
        Next
        Return result
    End Function

    Private Shared Function Decode(ByVal value As String) As String
        Return Regex.Replace(value.Replace("+", " "), "%([0-9A-Fa-f]{2})", Function(m) ChrW(Convert.ToInt32(m.Groups(1).Value, 16)))
    End Function

    Private Shared Function Envelope(ByVal body As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soapenv:Envelope xmlns:soapenv=""" & SoapEnvelope & """><soapenv:Body>" & body & "</soapenv:Body></soapenv:Envelope>"
    End Function

    Private Function Soap(ByVal request As XDocument) As String
        Dim operationElement As XElement = request.Root.Element(XName.Get("Body", SoapEnvelope)).Elements().First()
        Dim operation As String = operationElement.Name.LocalName
        Dim arg As Func(Of String, String) = Function(name) operationElement.Elements().Where(Function(e) e.Name.LocalName = name).Select(Function(e) e.Value).FirstOrDefault()
        Dim args As Func(Of String, String()) = Function(name) operationElement.Elements().Where(Function(e) e.Name.LocalName = name).Select(Function(e) e.Value).ToArray()
        Dim values As IEnumerable(Of String)
        Select Case operation
            Case "uploadFile"
                Upload(arg("soapSessionId"), Convert.FromBase64String(If(arg("file"), "")))
                values = {"true"}
            Case "getQueryResult", "addNew", "addNewFile"
                If Not Tables("users").Any(Function(user) user("id") = arg("username") AndAlso user("password") = arg("password")) Then
                    Throw New UnauthorizedAccessException("Anmeldung fehlgeschlagen für Benutzer " & arg("username"))
                End If
                If operation = "getQueryResult" Then
                    values = Result(arg("query"), args("fieldNames"), CInt(arg("startIndex")), CInt(arg("endIndex")))
                Else
                    Dim names() As String = args("fieldNames"), given() As String = args("fieldValues")
                    Dim record As Dictionary(Of String, String) = Enumerable.Range(0, names.Length).ToDictionary(Function(i) names(i), Function(i) given(i), StringComparer.OrdinalIgnoreCase)
                    AddRecord(record, If(operation = "addNewFile", Convert.FromBase64String(arg("file")), Nothing))
                    values = {"true"}
                End If
            Case Else
                Throw New NotSupportedException("Operation " & operation & " wird nicht angeboten")
        End Select
        Dim ns As String = operationElement.Name.NamespaceName
        Return Envelope("<" & operation & "Response xmlns=""" & ns & """>" & String.Concat(values.Select(Function(value) "<" & operation & "Return>" & WebUtility.HtmlEncode(value) & "</" & operation & "Return>")) & "</" & operation & "Response>")
    End Function

    ''' <summary>The values of the fields, row after row, for rows startIndex to before endIndex (-1: no bound); one empty string when no row fits.</summary>
    Private Function Result(ByVal text As String, ByVal fields() As String, ByVal startIndex As Integer, ByVal endIndex As Integer) As String()
        Dim query As New Query(text)
        Dim rows As IEnumerable(Of Dictionary(Of String, String)) = Tables(query.Table).Where(AddressOf query.Matches)
        If query.OrderBy <> "" Then rows = rows.OrderBy(Function(row) If(row.ContainsKey(query.OrderBy), row(query.OrderBy), ""))
        rows = rows.Skip(startIndex)
        If endIndex > -1 Then rows = rows.Take(endIndex - startIndex)
        Dim values() As String = rows.SelectMany(Function(row) fields.Select(Function(field) If(row.ContainsKey(field), row(field), ""))).ToArray()
        Return If(values.Length = 0, {""}, values)
    End Function

    Private Sub AddRecord(ByVal record As Dictionary(Of String, String), ByVal file() As Byte)
        Dim archive As List(Of Dictionary(Of String, String)) = Tables("archive")
        record("ROWNUMBER") = (archive.Max(Function(row) CInt(row("ROWNUMBER"))) + 1).ToString
        archive.Add(record)
        If file IsNot Nothing Then Files(record("ROWNUMBER")) = file
        Console.WriteLine("  neuer Datensatz: " & String.Join("; ", record.Select(Function(field) field.Key & "=" & field.Value)) & If(file Is Nothing, "", "; Datei " & file.Length & " Bytes"))
    End Sub

    ''' <summary>The file held under a ticket; the new-document page, if it came first, now makes its record.</summary>
    Private Sub Upload(ByVal ticket As String, ByVal file() As Byte)
        uploads(ticket) = file
        If pages.ContainsKey(ticket) Then NewFile(ticket)
    End Sub

    Private Function Action(ByVal parameters As Dictionary(Of String, String)) As String
        If parameters.ContainsKey("Command") AndAlso parameters("Command") = "NewFile" Then
            pages(parameters("STId")) = parameters
            If uploads.ContainsKey(parameters("STId")) Then NewFile(parameters("STId"))
            Return "<html><body>Neues Dokument wird gespeichert.</body></html>"
        End If
        Dim record As Dictionary(Of String, String) = Tables("archive").FirstOrDefault(Function(row) row("ROWNUMBER") = parameters("RowNumber"))
        If record Is Nothing Then Return "<html><body>Datensatz " & WebUtility.HtmlEncode(parameters("RowNumber")) & " nicht gefunden</body></html>"
        Return "<html><body><table>" & String.Concat(record.Select(Function(field) "<tr><th>" & field.Key & "</th><td>" & WebUtility.HtmlEncode(field.Value) & "</td></tr>")) & "</table></body></html>"
    End Function

    ''' <summary>The web client's new-document form, taken as saved: the page's fields and the uploaded file make a new record.</summary>
    Private Sub NewFile(ByVal ticket As String)
        Dim parameters As Dictionary(Of String, String) = pages(ticket)
        Dim control() As String = {"View", "Command", "RowNumber", "NewDocType", "NewDocGUID", "NewDocGUIDROW", "CPSRC", "CPDST", "Sec", "STId", "isUnlocked"}
        Dim record As Dictionary(Of String, String) = parameters.Where(Function(p) Not control.Contains(p.Key, StringComparer.OrdinalIgnoreCase)).ToDictionary(Function(p) p.Key.ToUpper, Function(p) p.Value, StringComparer.OrdinalIgnoreCase)
        record("TEMPLATE") = parameters("NewDocType")
        record("GUID") = If(parameters.ContainsKey("NewDocGUID"), parameters("NewDocGUID"), Guid.NewGuid.ToString("N").ToUpper)
        Dim source As Match = Regex.Match(If(parameters.ContainsKey("CPSRC"), parameters("CPSRC"), ""), "ROWNUMBER:(\d+);")
        If source.Success AndAlso parameters.ContainsKey("CPDST") Then
            Dim from As Dictionary(Of String, String) = Tables("archive").First(Function(row) row("ROWNUMBER") = source.Groups(1).Value)
            For Each field As String In parameters("CPDST").Split(","c)
                record(field) = If(from.ContainsKey(field), from(field), "")
            Next
        End If
        AddRecord(record, uploads(ticket))
        pages.Remove(ticket)
        uploads.Remove(ticket)
        If parameters.ContainsKey("NewDocGUIDROW") Then
            Dim caseFile As Dictionary(Of String, String) = Tables("archive").First(Function(row) row("ROWNUMBER") = parameters("NewDocGUIDROW"))
            caseFile("VDOCS") = If(caseFile.ContainsKey("VDOCS") AndAlso caseFile("VDOCS") <> "", caseFile("VDOCS") & ";", "") & record("GUID")
            Console.WriteLine("  Datensatz " & caseFile("ROWNUMBER") & ": VDOCS=" & caseFile("VDOCS"))
        End If
    End Sub
End Class
