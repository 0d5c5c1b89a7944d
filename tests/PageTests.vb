' Run against the started site and its database: ./run.sh test
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests run one at a time because of the assembly attribute, and the last test changes
''' store_settings for the whole database; each test makes its own hospital and suppliers with fresh
''' codes, so orders from other tests never enter its lists.
''' </summary>
Public Class PageTests

    <Fact>
    Public Sub OpeningThePageNeedsSignInAndListsTheLastMonthsApprovedOrders()
        Dim browser As New Browser()
        ' The user is not signed in, so the page redirects to the login; HttpClient follows the
        ' redirect and Open returns the address where it ended.
        Assert.Equal("/Login.aspx", browser.Open("POMultiApprovalMail.aspx"))
        Dim hoCode As String = Data.NewHospital(), suCode As String = Data.NewSupplier(True)
        ' Only RECENT should be listed: OLD is 40 days back, PENDING has status P rather than A,
        ' and OTHER belongs to another hospital.
        Data.NewPo(hoCode, suCode, "RECENT", -5)
        Data.NewPo(hoCode, suCode, "OLD", -40)
        Data.NewPo(hoCode, suCode, "PENDING", -5, status:="P")
        Data.NewPo(Data.NewHospital(), suCode, "OTHER", -5)

        browser.SignIn("U001", hoCode)

        Assert.Equal({"RECENT"}, browser.Listed())
        Assert.Contains("Supplier " & suCode, browser.Page)
    End Sub

    <Fact>
    Public Sub SearchListsTheOrdersDatedInTheRangeBothEndsIncluded()
        Dim browser As New Browser()
        Dim hoCode As String = Data.NewHospital(), suCode As String = Data.NewSupplier(True)
        For Each days As Integer In {-5, -10, -20, -30, -45}
            ' PO numbers follow the age, so -20 gives P20.
            Data.NewPo(hoCode, suCode, "P" & -days, days)
        Next
        browser.SignIn("U001", hoCode)

        browser.Search(Browser.Day(-30), Browser.Day(-10))

        ' P30 and P10 sit on the range ends and are kept, while P45 and P5 fall outside; the list
        ' runs by date, oldest first.
        Assert.Equal({"P30", "P20", "P10"}, browser.Listed())
    End Sub

    <Fact>
    Public Sub SearchWarnsOfBadDatesAndStaysUsable()
        Dim browser As New Browser()
        Dim hoCode As String = Data.NewHospital()
        Data.NewPo(hoCode, Data.NewSupplier(True), "P1", -1)
        browser.SignIn("U001", hoCode)

        ' 31 February does not exist, so the from date fails to parse.
        browser.Search("31/02/2026", Browser.Day(0))
        Assert.Contains("ShowError('Warning','Invalid From Date ');", browser.Page)
        browser.Search(Browser.Day(-1), "tomorrow")
        Assert.Contains("ShowError('Warning','Invalid To Date ');", browser.Page)
        browser.Search(Browser.Day(0), Browser.Day(-1))
        Assert.Contains("ShowError('Warning','From Date Cannot be Greater than To Date ');", browser.Page)

        browser.Search(Browser.Day(-1), Browser.Day(0))
        Assert.DoesNotContain("ShowError('Warning'", browser.Page)
        Assert.Equal({"P1"}, browser.Listed())
    End Sub

    <Fact>
    Public Sub SendMailsEachSupplierItsTickedOrdersWithThePdfAndMarksThem()
        Dim browser As New Browser()
        Dim hoCode As String = Data.NewHospital(), first As String = Data.NewSupplier(True), second As String = Data.NewSupplier(True)
        ' A1 is 10 at 2.50 = 25.00 and A3 is 2 at 5 = 10.00, so the first supplier's total is
        ' 35.00.
        Dim ticked As Integer = Data.NewPo(hoCode, first, "A1", -2, 10, 2.5D)
        Dim unticked As Integer = Data.NewPo(hoCode, first, "A2", -1)
        Dim alsoTicked As Integer = Data.NewPo(hoCode, first, "A3", -1, 2, 5)
        Dim other As Integer = Data.NewPo(hoCode, second, "B1", -1, 3, 100)
        ' B1 gets a second line priced 0 with no pdn_value, yet its total stays at 3 × 100 = 300,
        ' as the Three Hundred check below expects.
        DataAccess.Execute("INSERT INTO purchase_order_detail (po_cslno, itc_desc, pdn_qty, pdn_rate) VALUES (@p0, 'Not yet priced', 1, 0)", other)
        ' The signature is a real PNG, so the mail should embed it as a data URI image.
        Dim user As String = Data.NewUser(Png())
        browser.SignIn(user, hoCode)

        browser.Send("A1", "A3", "B1")

        Assert.Contains("ShowError('Info','Mail has been sent !');", browser.Page)
        ' Both ticked orders of the first supplier go into a single mail.
        Dim mail As String = Assert.Single(Data.MailsTo(first & "@supplier.example"))
        Assert.Contains("Subject: Approved Purchase Order", mail)
        For Each text As String In {"Test Hospital", "1 Test Road", "Supplier Street", ">A1<", Browser.Day(-2), ">A3<", "Gauze roll", "> 10.00<", ">2.50<", ">25.00<",
                                    "<b>35.00</b>", "Rupees Thirty Five  Only", "<img src='data:image/png;base64,"}
            Assert.Contains(text, mail)
        Next
        Assert.DoesNotContain(">A2<", mail)
        ' Takes the attachment's file name and its base64 body; once decoded, the body must begin
        ' with the %PDF header.
        Dim pdf As Match = Regex.Match(mail, "filename=""(.*)""\n\n([A-Za-z0-9+/=\n]+)")
        Assert.Equal("PO_Supplier " & first & ".pdf", pdf.Groups(1).Value)
        Assert.StartsWith("%PDF", Text.Encoding.ASCII.GetString(Convert.FromBase64String(pdf.Groups(2).Value)))
        Assert.Contains("Rupees Three Hundred  Only", Assert.Single(Data.MailsTo(second & "@supplier.example")))
        ' Only ticked orders are marked Y; the unticked A2 keeps N.
        Assert.Equal({"Y", "N", "Y", "Y"}, {Data.MailStatus(ticked), Data.MailStatus(unticked), Data.MailStatus(alsoTicked), Data.MailStatus(other)})
    End Sub

    <Fact>
    Public Sub SendWarnsOfNothingTickedOfASupplierWithoutEmailAndOfAFailedMail()
        Dim browser As New Browser()
        Dim hoCode As String = Data.NewHospital(), noEmail As String = Data.NewSupplier(False), withEmail As String = Data.NewSupplier(True)
        Dim unmailed As Integer = Data.NewPo(hoCode, noEmail, "N1", -1)
        Data.NewPo(hoCode, withEmail, "E1", -1)
        ' An address without @ makes adding the recipient throw, so the send fails.
        Dim badEmail As String = Data.NewSupplier(False)
        DataAccess.Execute("UPDATE supplier SET suc_email = 'orders at supplier.example' WHERE su_code = @p0", badEmail)
        Dim unsent As Integer = Data.NewPo(hoCode, badEmail, "F1", -1)
        ' These bytes are not an image, so the mail should leave the signature out.
        Dim user As String = Data.NewUser(Text.Encoding.ASCII.GetBytes("not an image"))
        browser.SignIn(user, hoCode)

        browser.Send()
        Assert.Contains("ShowError('Warning','Please select a Purchase Order')", browser.Page)

        browser.Send("N1")
        Assert.Contains("ShowError('Error','Please enter email id for Supplier " & noEmail & "! ');", browser.Page)
        ' A supplier without an email gets an error, and its order stays unmarked.
        Assert.Equal("N", Data.MailStatus(unmailed))

        browser.Send("E1")
        Assert.DoesNotContain("<img", Assert.Single(Data.MailsTo(withEmail & "@supplier.example")))

        browser.Send("F1")
        Assert.Contains("ShowError('Error','Mail Sending Failed');", browser.Page)
        ' A failed send leaves the order unmarked.
        Assert.Equal("N", Data.MailStatus(unsent))
    End Sub

    <Fact>
    Public Sub TotalsAreWordedInLakhsAndCroresOrInThousandsAndMillions()
        ' This version takes a Decimal and groups in lakhs (100,000) and crores (10,000,000), so
        ' 20304005.25 is 2 crore, 3 lakh, 4 thousand, 5 and 25 paise.
        Assert.Equal("Rupees One Thousand Two Hundred  Only", PharmacyStore_POMultiApprovalMail.NumberToWords(1200D))
        Assert.Equal("Rupees One Thousand Two Hundred  and Thirty Four and Fifty Paise Only", PharmacyStore_POMultiApprovalMail.NumberToWords(1234.5D))
        Assert.Equal("Rupees One Lakh Fifty Thousand  Only", PharmacyStore_POMultiApprovalMail.NumberToWords(150000D))
        Assert.Equal("Rupees Two Crore Three Lakh Four Thousand Five and Twenty Five Paise Only", PharmacyStore_POMultiApprovalMail.NumberToWords(20304005.25D))

        Dim store As New PharmacyStoreBLL()
        ' The store's version takes whole and fraction as strings and groups in thousands and
        ' millions; a fraction of "5" means 50 paise and "05" means 5.
        Assert.Equal("Rupees One Thousand Two Hundred Only", store.NumberToWords("1200", "00", "U"))
        Assert.Equal("Rupees One Thousand Two Hundred Thirty Four and Fifty Paise Only", store.NumberToWords("1234", "5", "U"))
        Assert.Equal("Rupees Two Million Three Hundred Four Thousand Fifteen and Five Paise Only", store.NumberToWords("2304015", "05", "U"))

        ' Through a mail, with the register type of the database.
        Dim browser As New Browser()
        Dim hoCode As String = Data.NewHospital(), suCode As String = Data.NewSupplier(True)
        ' 3 × 500.25 = 1500.75, which the store's version words once register_type is U.
        Data.NewPo(hoCode, suCode, "U1", -1, 3, 500.25D)
        browser.SignIn("U001", hoCode)
        DataAccess.Execute("UPDATE store_settings SET register_type = 'U'")
        Try
            browser.Send("U1")
        Finally
            DataAccess.Execute("UPDATE store_settings SET register_type = 'I'")
        End Try
        Assert.Contains("Rupees One Thousand Five Hundred and Seventy Five Paise Only", Assert.Single(Data.MailsTo(suCode & "@supplier.example")))
    End Sub

    ''' <summary>
    ''' A blank 20 × 10 bitmap saved as PNG bytes.
    ''' </summary>
    Private Shared Function Png() As Byte()
        Using image As New Drawing.Bitmap(20, 10), stream As New MemoryStream()
            image.Save(stream, Drawing.Imaging.ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function
End Class
