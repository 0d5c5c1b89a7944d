' Drives the started site (./run.sh) as a browser does, with full postbacks of the page's form, and puts test data in its database.
Public Class Browser
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {
        .BaseAddress = New Uri("http://127.0.0.1:8080/")}
    Public Page As String

    ' Returns the address that the request ends at.
    Public Function Open(ByVal path As String) As String
        Dim response As HttpResponseMessage = client.GetAsync(path).Result
        Page = response.Content.ReadAsStringAsync().Result
        Return response.RequestMessage.RequestUri.AbsolutePath
    End Function

    Public Sub SignIn(ByVal userCode As String, ByVal hoCode As String)
        Open("Login.aspx?UserCode=" & userCode & "&HoCode=" & hoCode & "&StoreCounter=S001")
    End Sub

    Public Sub Search(ByVal fromDate As String, ByVal toDate As String)
        Post("SearchBtn", {}, fromDate, toDate)
    End Sub

    ' Ticks the rows of the PO numbers given and presses Send.
    Public Sub Send(ByVal ParamArray poNumbers() As String)
        Post("btnSend", poNumbers, Nothing, Nothing)
    End Sub

    Private Sub Post(ByVal button As String, ByVal poNumbers() As String, ByVal fromDate As String, ByVal toDate As String)
        Dim fields As Dictionary(Of String, String) = Inputs().ToDictionary(Function(f) f.Key, Function(f) f.Value)
        fields(button) = button
        For Each poNumber As String In poNumbers
            fields(Inputs().First(Function(f) f.Key.EndsWith("$hidPoNo") AndAlso f.Value = poNumber).Key.Replace("$hidPoNo", "$chkAppprove")) = "on"
        Next
        If fromDate IsNot Nothing Then fields("txtFrmDate") = fromDate : fields("txtToDate") = toDate
        Page = client.PostAsync("POMultiApprovalMail.aspx", New FormUrlEncodedContent(fields)).Result.Content.ReadAsStringAsync().Result
    End Sub

    ' The hidden and text inputs of the page, by name.
    Private Function Inputs() As IEnumerable(Of KeyValuePair(Of String, String))
        Return From input As Match In Regex.Matches(Page, "<input [^>]*>")
               Let attribute = Function(name As String) WebUtility.HtmlDecode(Regex.Match(input.Value, " " & name & "=""([^""]*)""").Groups(1).Value)
               Where attribute("type") = "hidden" OrElse attribute("type") = "text"
               Select New KeyValuePair(Of String, String)(attribute("name"), attribute("value"))
    End Function

    ' The PO numbers listed, in their order.
    Public Function Listed() As String()
        Return Inputs().Where(Function(f) f.Key.EndsWith("$hidPoNo")).Select(Function(f) f.Value).ToArray()
    End Function

    Public Shared Function Day(ByVal daysFromToday As Integer) As String
        Return DateTime.Today.AddDays(daysFromToday).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function
End Class

Public Class Data
    Public Shared Function NewCode() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 9)
    End Function

    Public Shared Function NewHospital() As String
        Dim code As String = NewCode()
        DataAccess.Execute("INSERT INTO hospital (ho_code, hospitalname, hospitaladdress1) VALUES (@p0, 'Test Hospital', '1 Test Road')", code)
        Return code
    End Function

    ' A user whose purchase signature holds the bytes given.
    Public Shared Function NewUser(ByVal signature As Byte()) As String
        Dim code As String = NewCode()
        DataAccess.Execute("INSERT INTO purchase_signature VALUES (@p0, @p1)", code, signature)
        Return code
    End Function

    ' A supplier whose email is its code at supplier.example, or none.
    Public Shared Function NewSupplier(ByVal withEmail As Boolean) As String
        Dim code As String = NewCode()
        DataAccess.Execute("INSERT INTO supplier (su_code, suc_name, suc_email, suc_add1) VALUES (@p0, 'Supplier ' || @p0, @p1, 'Supplier Street')",
                           code, If(withEmail, code & "@supplier.example", Nothing))
        Return code
    End Function

    ' An approved PO with one item line of the quantity and rate given.
    Public Shared Function NewPo(ByVal hoCode As String, ByVal suCode As String, ByVal poNo As String, ByVal daysFromToday As Integer,
                                 Optional ByVal qty As Decimal = 1, Optional ByVal rate As Decimal = 1, Optional ByVal status As String = "A") As Integer
        Dim poCslno As Integer = CInt(DataAccess.GetTable("INSERT INTO purchase_order (po_no, po_date, ho_code, su_code, po_status) " &
            "VALUES (@p0, @p1, @p2, @p3, @p4) RETURNING po_cslno", poNo, DateTime.Today.AddDays(daysFromToday), hoCode, suCode, status).Rows(0)(0))
        DataAccess.Execute("INSERT INTO purchase_order_detail (po_cslno, itc_desc, pdn_qty, pdn_rate, pdn_value) VALUES (@p0, 'Gauze roll', @p1, @p2, @p1 * @p2)",
                           poCslno, qty, rate)
        Return poCslno
    End Function

    Public Shared Function MailStatus(ByVal poCslno As Integer) As String
        Return DataAccess.GetTable("SELECT po_mail_status FROM purchase_order WHERE po_cslno = @p0", poCslno).Rows(0)(0).ToString()
    End Function

    ' The mails that the receiver keeps for the address (run.sh: var/mail).
    Public Shared Function MailsTo(ByVal address As String) As String()
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "var", "mail", "new")
        Return Directory.GetFiles(folder).Select(Function(f) File.ReadAllText(f)).Where(Function(m) m.Contains("To: " & address & vbLf)).ToArray()
    End Function
End Class
