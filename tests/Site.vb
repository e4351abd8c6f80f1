Imports System.Net
Imports System.Net.Http
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' Drives the started page over HTTP as a browser does (its own session and cookies), and makes the
''' rows a test needs. BASE_URL and DB_CONNECTION point it elsewhere than this machine.
''' </summary>
Public Class Site
    Public Const PagePath As String = "/OP/VisitClosing.aspx"
    ''' <summary>
    ''' Each environment variable wins when set; otherwise the local default applies.
    ''' </summary>
    Private Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("BASE_URL"), "http://127.0.0.1:8080")
    Private Shared ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("DB_CONNECTION"),
        "Host=127.0.0.1;Database=visitclosing;Username=visitclosing;Password=visitclosing")
    ''' <summary>
    ''' One instance for the whole run, so every generated code comes from one sequence.
    ''' </summary>
    Private Shared ReadOnly Random As New Random()

    ''' <summary>
    ''' Redirects are not followed, so a test sees the 302 and its Location itself. Each Site has
    ''' its own handler and cookie store, and so its own server session.
    ''' </summary>
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri(BaseUrl)}
    ''' <summary>
    ''' The last page body. PostBack and the readers parse it, so Open or SignIn must run first.
    ''' </summary>
    Public Html As String

    Public Function Open() As HttpResponseMessage
        Dim response As HttpResponseMessage = _client.GetAsync(PagePath).Result
        Html = response.Content.ReadAsStringAsync().Result
        Return response
    End Function

    Public Sub SignIn(ByVal hoCode As String, ByVal userCode As String)
        Dim form As New Dictionary(Of String, String) From {{"HoCode", hoCode}, {"UserCode", userCode}, {"UserName", userCode}}
        ' The sign-in's redirect is not followed. Its session cookie stays in the handler, and the
        ' following Open loads the page into Html.
        _client.PostAsync("/Login.aspx", New FormUrlEncodedContent(form)).Result.Dispose()
        Open()
    End Sub

    ''' <summary>Posts the page's form back with the given fields changed or added.</summary>
    Public Sub PostBack(ByVal changes As Dictionary(Of String, String))
        Dim fields As New Dictionary(Of String, String)
        ' Every named input is collected as a browser would send it, hidden state fields included.
        ' Buttons are skipped, so no button event fires unless changes names one.
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim name As String = Attribute(input.Value, "name")
            Dim type As String = Attribute(input.Value, "type")
            ' An unchecked checkbox is left out, as browsers leave it out. For example, a checkbox
            ' tag without "checked" is not posted.
            If name <> "" AndAlso type <> "submit" AndAlso type <> "image" AndAlso type <> "button" AndAlso
               (type <> "checkbox" OrElse input.Value.Contains("checked")) Then
                ' Attribute values arrive HTML-encoded, so "&amp;" in a tag is posted back as "&".
                fields(name) = WebUtility.HtmlDecode(Attribute(input.Value, "value"))
            End If
        Next
        ' Each select posts the value of the selected option that follows it, matched in the exact
        ' attribute order ASP.NET writes.
        For Each list As Match In Regex.Matches(Html, "<select\b[^>]*name=""([^""]+)""[^>]*>.*?<option selected=""selected"" value=""([^""]*)""", RegexOptions.Singleline)
            fields(list.Groups(1).Value) = list.Groups(2).Value
        Next
        ' Changes are applied last, so they override collected values. Adding __EVENTTARGET or a
        ' button's name is what raises the server event.
        For Each change In changes
            fields(change.Key) = change.Value
        Next
        ' The response replaces Html, so the next PostBack posts from the new page.
        Html = _client.PostAsync(PagePath, New FormUrlEncodedContent(fields)).Result.Content.ReadAsStringAsync().Result
    End Sub

    ''' <summary>The posted name of a field in the list row of the visit.</summary>
    Public Function RowField(ByVal vscslno As String, ByVal field As String) As String
        ' Finds the input named "…$vscslno" whose value is the visit's serial and keeps the naming
        ' prefix. For example, a name "grid$ctl02$vscslno" with field "chkclose" gives
        ' "grid$ctl02$chkclose". The name must come before the value in the tag.
        Dim prefix As String = Regex.Match(Html, "name=""([^""]+)\$vscslno""[^>]*value=""" & vscslno & """").Groups(1).Value
        ' Fails the test when the visit is not in the list.
        Assert.NotEqual("", prefix)
        Return prefix & "$" & field
    End Function

    ''' <summary>The messages that the server's scripts show, as "Type: text".</summary>
    Public Function Messages() As List(Of String)
        ' Reads calls of ShowError('Type','text') from the registered scripts. For example,
        ' ShowError('Info','Data saved successfully ') gives "Info: Data saved successfully".
        Return Regex.Matches(Html, "ShowError\('(\w+)','([^']*)'\)").Select(Function(m) m.Groups(1).Value & ": " & m.Groups(2).Value.Trim()).ToList()
    End Function

    Public Function FieldValue(ByVal id As String) As String
        ' Returns "" when no input has that id, because the empty match has no value attribute.
        Return Attribute(Regex.Match(Html, "<input\b[^>]*id=""" & id & """[^>]*>").Value, "value")
    End Function

    Public Function CallPageMethod(ByVal name As String, ByVal vscslno As String, ByVal docode As String, ByVal ptno As String) As JsonElement
        ' The anonymous types serialize to {"paramData":{"vscslno":…,"docode":…,"ptnum":…}}, with
        ' the first two names inferred from the variables. The page method's parameter must
        ' therefore be named paramData.
        Dim body As String = JsonSerializer.Serialize(New With {.paramData = New With {vscslno, docode, .ptnum = ptno}})
        Dim response As HttpResponseMessage = _client.PostAsync(PagePath & "/" & name, New StringContent(body, Text.Encoding.UTF8, "application/json")).Result
        ' ASP.NET AJAX wraps a page method's JSON result in a "d" property.
        Return JsonDocument.Parse(response.Content.ReadAsStringAsync().Result).RootElement.GetProperty("d")
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' The leading whitespace keeps "name" from matching inside an attribute such as
        ' "data-name". Only double-quoted values are read, and a missing attribute gives "".
        Return Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value
    End Function

    ' The database

    Public Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As List(Of String)
        Dim rows As New List(Of String)
        Using con As New NpgsqlConnection(ConnectionString)
            con.Open()
            Using cmd As New NpgsqlCommand(sql, con)
                For i As Integer = 0 To values.Length - 1
                    ' Values bind by position as p0, p1 and so on, matching the @p names in the
                    ' SQL.
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        ' Each row becomes its columns joined with "|", and NULL becomes "". For
                        ' example, R2, Seen, Y and T123456 give "R2|Seen|Y|T123456".
                        rows.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(c) reader(c).ToString())))
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    Public Shared Function NewCode(ByVal prefix As String) As String
        ' The upper bound is exclusive, so the number has six digits, 100000 to 999998.
        Return prefix & Random.Next(100000, 999999).ToString()
    End Function

    ''' <summary>A new hospital with its parameters, and a user of it who holds the close right or not.</summary>
    Public Shared Function NewHospital(ByVal withRight As Boolean, Optional ByVal closeDays As Integer = 0) As String
        Dim code As String = NewCode("T")
        ' Three inserts in one command, their VALUES in each table's column order. The same code
        ' serves as hospital and user code, which is why tests sign in with (hospital, hospital).
        Query("INSERT INTO hospital VALUES (@p0, 'Test', 2); INSERT INTO opparameter VALUES (@p0, @p1);" &
              " INSERT INTO users VALUES (@p0, 'Test user')", code, closeDays)
        If withRight Then
            ' Gives the user the usermenu row for module 'OP' in this hospital; without it the
            ' user lacks the close right.
            Query("INSERT INTO usermenu VALUES (@p0, @p0, 'OP', 'ALLOW_VISIT_CLOSE')", code)
        End If
        Return code
    End Function

    ''' <summary>
    ''' A visit of that hospital registered by its user, daysAgo days ago, with a new patient and doctor
    ''' and one bill of each given net amount (collected ones with a receipt). Its serial, doctor and
    ''' patient number, in that order.
    ''' </summary>
    Public Shared Function AddVisit(ByVal hoCode As String, ByVal daysAgo As Integer, ByVal ParamArray bills() As (Amount As Decimal, Collected As Boolean)) As String()
        ' The patient number is "0000" plus six digits, ten characters in all, matching
        ' PatientBLL's zero padding. So a search typed without the leading zeros still finds it.
        Dim visit As String = NewCode("V"), doctor As String = NewCode("D"), patient As String = "0000" & NewCode("")
        ' The visitmast serial is the visit's serial plus "D", and both rows are dated daysAgo
        ' days back. The detail's user is hoCode, the user NewHospital made.
        Query("INSERT INTO doctor VALUES (@p1, 'Dr. Test'); INSERT INTO patient VALUES (@p2, '1', 'Test Patient', NULL);" &
              " INSERT INTO visitkey VALUES (@p0, @p3, @p2, @p1, now() - make_interval(days => @p4), NULL);" &
              " INSERT INTO visitmast VALUES (@p0 || 'D', @p0, @p3, now() - make_interval(days => @p4), @p3)",
              visit, doctor, patient, hoCode, daysAgo)
        For Each bill In bills
            Dim billNo As String = NewCode("B")
            ' The bill is stored as collected ('Y') or not ('N') according to the tuple.
            Query("INSERT INTO opbill VALUES (@p0, @p1, @p2, @p3, 'Consultation', now(), 'C1', @p4, 'N', NULL, @p5)",
                  billNo, visit, patient, doctor, bill.Amount, If(bill.Collected, "Y", "N"))
            If bill.Collected Then
                ' Only collected bills get a receipt. The bill number makes receipts distinct,
                ' which is where the two distinct rpc_slno of the save test come from.
                Query("INSERT INTO opreceipt VALUES (@p0, @p0, '01', 'RC')", billNo)
            End If
        Next
        ' Tests index this array as 0 serial, 1 doctor, 2 patient.
        Return {visit, doctor, patient}
    End Function

End Class
