Imports System.Data
Imports System.IO
Imports System.Math
Imports System.Text
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.PdfGenerator
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls


Partial Class PharmacyStore_POMultiApprovalMail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page-level helper used by FillRepeater and btnSend_ServerClick for date parsing, client
    ''' script output and logging; other methods build their own GenFunction instances.
    ''' </summary>
    Private _genFn As GenFunction = New GenFunction()
    ''' <summary>
    ''' QtyDecimal and invdecimal are filled only on the first (non-postback) load from the first
    ''' settings row; a new page instance is built for each request and these fields are not kept in
    ''' ViewState, so on postbacks they hold 0.
    ''' </summary>
    Public QtyDecimal As Integer
    Public invdecimal As Integer


    ''' <summary>
    ''' CheckSession runs on every request, postbacks included, before anything else. On the first
    ''' request the date boxes default to the last month, the decimal settings are read and the
    ''' search runs at once. Exceptions are only logged, so the user sees a page with no message.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim clsSession As GenFunction = New GenFunction

        clsSession.CheckSession()

        Try
            If (Not IsPostBack) Then

                ' Invariant culture keeps the text in the exact dd/MM/yyyy shape that FillRepeater
                ' parses back. AddMonths clamps the day, so a request on the 31st of a month whose
                ' previous month has 30 days defaults to the 30th.
                Me.txtFrmDate.Value = DateTime.Now.AddMonths(-1).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                Me.txtToDate.Value = DateTime.Now.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                Dim dtInv As DataTable = New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL().GetInventorySettingsForHospital

                ' Only the first row is read; an empty settings table throws here and is caught by
                ' the handler below, which also skips the initial search.
                QtyDecimal = dtInv.Rows(0)("HON_DECIMAL")
                invdecimal = dtInv.Rows(0)("HON_INVENTORYDECIMAL")
                ' The handler ignores its arguments, so passing Nothing only reuses its
                ' FillRepeater call.
                SearchBtn_ServerClick(Nothing, Nothing)
            End If
        Catch ex As Exception
            ' This local declaration hides the page-level _genFn field inside the Catch block.
            Dim _genFn As GenFunction = New GenFunction()
            _genFn.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, "", "", Nothing)
        End Try
    End Sub


    Protected Sub SearchBtn_ServerClick(sender As Object, e As EventArgs) Handles SearchBtn.ServerClick
        FillRepeater()
    End Sub


    ''' <summary>
    ''' Validates the date boxes, loads approved purchase orders for the hospital in
    ''' Session("HoCode") and binds them to the repeater. It also caches the result table in
    ''' ViewState, which is where ApprovedPoListMail reads the supplier codes on the Send postback,
    ''' so a search must have bound the grid before sending.
    ''' </summary>
    Sub FillRepeater()
        Try
            Dim GRNList As New DataTable
            Dim SuName As String
            Dim PONO As String
            Dim FromDate As DateTime
            Dim ToDate As DateTime
            Dim strStatus As String
            ' A blank box skips parsing and leaves the date at DateTime.MinValue. For example, a
            ' filled From date with a blank To date leaves ToDate at MinValue, and the From > To
            ' check below then rejects the search.
            If (txtFrmDate.Value.Trim.Length > 0) Then
                ' On unparseable text the method shows a warning and leaves early without
                ' rebinding, so the grid and the ViewState cache keep the previous results.
                If _genFn.ConvertToDate(txtFrmDate.Value.Trim, FromDate, "dd/MM/yyyy") = False Then
                    _genFn.RunScript(Me, "ShowError('Warning','Invalid From Date ');", True)
                    txtFrmDate.Focus()
                    Exit Sub
                End If
            End If

            If (txtToDate.Value.Trim.Length > 0) Then
                If _genFn.ConvertToDate(txtToDate.Value.Trim, ToDate, "dd/MM/yyyy") = False Then
                    _genFn.RunScript(Me, "ShowError('Warning','Invalid To Date ');", True)
                    txtToDate.Focus()
                    Exit Sub
                End If
            End If
            ' Both values come from date-only text, so the same day in both boxes passes.
            If (FromDate > ToDate) Then
                _genFn.RunScript(Me, "ShowError('Warning','From Date Cannot be Greater than To Date ');", True)
                txtFrmDate.Focus()
                Exit Sub
            End If

            ' Of these three, only strStatus is passed to the query, always as an empty string;
            ' the other two are only initialised here.
            strStatus = ""
            SuName = ""
            PONO = ""

            GRNList = New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL().POListAfterApproval(FromDate, ToDate, strStatus, Session("HoCode"))
            ' The DataTable is serialised into the page's ViewState; ApprovedPoListMail casts it
            ' back and reads only its SU_CODE column.
            ViewState("ApprovedPo") = GRNList
            If GRNList.Rows.Count > 0 Then
                rptGRNWiseSearch.DataSource = GRNList
                rptGRNWiseSearch.DataBind()
            Else
                ' Binding Nothing clears any rows left from an earlier search when the new range
                ' returns nothing.
                rptGRNWiseSearch.DataSource = Nothing
                rptGRNWiseSearch.DataBind()
            End If
        Catch ex As Exception
            Dim _genFn As GenFunction = New GenFunction()
            _genFn.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl)
        End Try
    End Sub

    ''' <summary>
    ''' ApprovedPoListMail logs and rethrows its own exceptions, so a failure is logged twice, here
    ''' and there, before the generic failure message is shown.
    ''' </summary>
    Protected Sub btnSend_ServerClick(sender As Object, e As EventArgs) Handles btnSend.ServerClick
        Try
            ApprovedPoListMail()
        Catch ex As Exception
            _genFn.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, "", "", Nothing)
            _genFn.RunScript(Me, "ShowError('Error','Mail Sending Failed');", False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one HTML letter per supplier from the cached search results. Each letter lists every
    ''' checked purchase order of that supplier with its detail lines and total, and is turned into
    ''' a PDF when possible, emailed to the supplier's address, and then each mailed order is
    ''' flagged. Suppliers without an email address are collected and reported instead. Any send
    ''' failure throws, which stops the remaining suppliers; orders already flagged stay flagged.
    ''' </summary>
    Private Sub ApprovedPoListMail()
        Dim ReferenceBLL As New Cylaza.Mediware.CAS.Domain.ReferenceBLL
        Dim spList As New DataTable
        Dim InconsistentSP As String = ""
        Dim IsIPVisit As Boolean
        Dim ToDate As DateTime
        Dim FromDate As DateTime
        Dim FailCount As Integer = 0
        Dim StoreCounter As String
        Dim PoCslnoStr As String = ""
        Dim genFn As New GenFunction()
        Dim patientBLL As New Cylaza.Mediware.CAS.Domain.PatientBLL()
        Dim supplierAdd As New DataTable
        Dim HospitalDt As New DataTable
        Dim criteria As New Cylaza.Mediware.CAS.Core.Criteria
        Dim hospitalBLL As New Cylaza.Mediware.CAS.Domain.HospitalBLL()
        Dim doctorDto As New Cylaza.Mediware.CAS.Core.DoctorDto
        Dim doctorBLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL()
        Dim hospAddr As String = ""
        Dim hospContact As String = ""
        Dim desc As String = ""
        Dim sr As New GenFunction
        Dim opConsultDto As New Cylaza.Mediware.CAS.Core.OpConsultDto()
        Dim opConsultBLL As New Cylaza.Mediware.CAS.Domain.OpConsultBLL()
        Dim ipDiagnosisBLL As New Cylaza.Mediware.CAS.Domain.IpDiagnosisBLL()
        Dim ipConsultDto As New Cylaza.Mediware.CAS.Core.IPConsultDto()
        Dim ipConsultBLL As New Cylaza.Mediware.CAS.Domain.IPConsultBLL
        Dim sbd As New StringBuilder
        Dim signatureDt As New DataTable
        Dim StoreBLL As New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL
        Dim IsValidEmailId As Boolean = False
        Dim dtsupplierAdd As New DataTable
        Dim ComSupEMailMISSED As String = ""
        Try
            Dim PoList As List(Of String) = New List(Of String)
            ' Only the first hospital row is used, for the name, address, phone and email in every
            ' letter.
            HospitalDt = hospitalBLL.RetrieveAsDt(criteria, Session("hocode"))
            Dim dtPO As DataTable = ViewState("ApprovedPo")
            ' ToTable(True, "SU_CODE") keeps one row per distinct supplier code, so each supplier
            ' is handled at most once in the outer loop.
            dtPO = dtPO.DefaultView.ToTable(True, "SU_CODE")
            If dtPO.Rows.Count > 0 Then
                For Each drSup In dtPO.Rows
                    Dim suCode As String = drSup("SU_CODE")
                    ' The first supplier row provides the name and email; a code with no supplier
                    ' row throws at the next line and aborts the whole send.
                    supplierAdd = New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL().GetSupplierEmail(suCode)
                    Dim SuppName As String = supplierAdd.Rows(0).Item("suc_name").ToString()
                    ' These builders are declared inside the supplier loop, so each supplier's
                    ' letter starts with an empty PO table and detail list.
                    Dim Strhead As String = ""
                    Dim strDtl As String = ""
                    Dim Strbody As String = ""
                    With rptGRNWiseSearch
                        ' Walks the repeater looking for the first checked row of this supplier;
                        ' that row triggers building and sending the whole letter, and the inner
                        ' loop below gathers all of the supplier's checked rows.
                        For i = 0 To .Items.Count - 1

                            Dim chkAppr As CheckBox = DirectCast(.Items(i).FindControl("chkAppprove"), CheckBox)
                            Dim hidSuCode As HtmlControls.HtmlInputHidden = DirectCast(.Items(i).FindControl("hidSuCode"), HtmlControls.HtmlInputHidden)
                            If (chkAppr.Checked = True) Then
                                If hidSuCode.Value.Trim = suCode Then
                                    ' PoList holds supplier codes already mailed or reported as
                                    ' missing an email. With rows A1 and A2 both checked for
                                    ' supplier A, row A1 sends one mail covering both and adds A,
                                    ' so row A2 is skipped.
                                    If Not PoList.Contains(suCode) Then
                                        If Not (supplierAdd.Rows(0).Item("suc_email").ToString()) = "" Then
                                            ' hospAddr is declared outside both loops, so it is
                                            ' reset here before each letter is built.
                                            hospAddr = ""
                                            ' Non-null address parts are joined with ", ". For
                                            ' example, Address1 "X", a null Address2 and Address3
                                            ' "Y" give "X, Y". Phone and email are then added
                                            ' after a line break.
                                            If Not IsDBNull(HospitalDt.Rows(0)("HospitalAddress1")) Then
                                                hospAddr = CStr(HospitalDt.Rows(0)("HospitalAddress1"))
                                            End If
                                            If Not IsDBNull(HospitalDt.Rows(0)("HospitalAddress2")) Then
                                                If hospAddr.Trim.Length > 0 Then
                                                    hospAddr = hospAddr & ", " & HospitalDt.Rows(0)("HospitalAddress2")
                                                Else
                                                    hospAddr = HospitalDt.Rows(0)("HospitalAddress2")
                                                End If
                                            End If
                                            If Not IsDBNull(HospitalDt.Rows(0)("HospitalAddress3")) Then
                                                If hospAddr.Trim.Length > 0 Then
                                                    hospAddr = hospAddr & ", " & HospitalDt.Rows(0)("HospitalAddress3")
                                                Else
                                                    hospAddr = HospitalDt.Rows(0)("HospitalAddress3")
                                                End If
                                            End If
                                            If Not IsDBNull(HospitalDt.Rows(0)("HospitalAddress4")) Then
                                                If hospAddr.Trim.Length > 0 Then
                                                    hospAddr = hospAddr & ", " & HospitalDt.Rows(0)("HospitalAddress4")
                                                Else
                                                    hospAddr = HospitalDt.Rows(0)("HospitalAddress4")
                                                End If
                                            End If

                                            If Not IsDBNull(HospitalDt.Rows(0)("HospitalPhone")) Then
                                                If hospAddr.Trim.Length > 0 Then
                                                    hospAddr = hospAddr & "<br/>Phone : " & HospitalDt.Rows(0)("HospitalPhone")
                                                Else
                                                    hospAddr = "<br/>Phone: " & HospitalDt.Rows(0)("HospitalPhone")
                                                End If
                                            End If
                                            If Not IsDBNull(HospitalDt.Rows(0)("HospitalEmail")) Then
                                                If hospAddr.Trim.Length > 0 Then
                                                    hospAddr = hospAddr & ", Email : " & HospitalDt.Rows(0)("HospitalEmail")
                                                Else
                                                    hospAddr = "Email : " & HospitalDt.Rows(0)("HospitalEmail")
                                                End If
                                            End If

                                            ' The template is read again for every supplier
                                            ' because desc is overwritten by the placeholder
                                            ' replacements. The text is HTML-decoded before
                                            ' substitution.
                                            Dim pathStr As String = Server.MapPath("~") + "/html/"
                                            Dim fInfo As New FileInfo(pathStr + "ApprovedPurchaseOrder.htm")
                                            Dim strRead As StreamReader = fInfo.OpenText()
                                            desc = Server.HtmlDecode(strRead.ReadToEnd())
                                            strRead.Close()
                                            desc = desc.Replace("[BHospitalName]", If((Not IsDBNull(HospitalDt.Rows(0)("HospitalName"))), HospitalDt.Rows(0)("HospitalName"), ""))
                                            desc = desc.Replace("[Address]", hospAddr)

                                            Strhead = Strhead + "<div >"
                                            Strhead = Strhead + "<table id='tblsecondBookList' style='margin-top: 5px;margin-left: 20px;' width='100%'   cellspacing='0' cellpadding='0' >"
                                            Strhead = Strhead + "<thead> "
                                            Strhead = Strhead + "<tr> "
                                            Strhead = Strhead & "       <th nowrap width='1%' style='text-align:left;font-size:10pt;height:20px;border-bottom: 1px #e5e5e5 solid;background-color:rgb(221, 221, 221);'>PO#</th>"
                                            Strhead = Strhead & "       <th nowrap width='1%' style='text-align:left;font-size:10pt;height:20px;border-bottom: 1px #e5e5e5 solid;background-color:rgb(221, 221, 221);'>Date</th>"
                                            Strhead = Strhead & "</tr>"
                                            Strhead = Strhead & "</thead> "
                                            Strhead = Strhead & "<tbody> "
                                            ' PoTotal is the sum of detail values across all
                                            ' checked orders of this supplier, not per order.
                                            Dim PoTotal As Decimal = 0
                                            Dim hasRow As Boolean = False
                                            With rptGRNWiseSearch
                                                ' Second pass over the repeater that collects every
                                                ' checked row of the current supplier into the same
                                                ' letter.
                                                For j = 0 To .Items.Count - 1
                                                    Dim chkAppr1 As CheckBox = DirectCast(.Items(j).FindControl("chkAppprove"), CheckBox)
                                                    If (chkAppr1.Checked = True) Then
                                                        Dim hidSuCodeInner As HtmlControls.HtmlInputHidden = DirectCast(.Items(j).FindControl("hidSuCode"), HtmlControls.HtmlInputHidden)
                                                        If hidSuCodeInner.Value.Trim = suCode Then
                                                            If hasRow = False Then
                                                                hasRow = True
                                                            End If
                                                            ' Setting this flag means at least one order was
                                                            ' included in a mail; it drives the "select a
                                                            ' Purchase Order" warning at the end.
                                                            IsValidEmailId = True
                                                            ' Serial numbers build up across all suppliers with
                                                            ' a trailing comma, for example "12,15,".
                                                            PoCslnoStr = PoCslnoStr & DirectCast(.Items(j).FindControl("hidpocslno"), HtmlControls.HtmlInputHidden).Value.Trim() & ","
                                                            Dim poCslno As String = DirectCast(.Items(j).FindControl("hidpocslno"), HtmlControls.HtmlInputHidden).Value.Trim()
                                                            Strhead = Strhead + "<tr> "
                                                            ' Each order adds a row with its number and date
                                                            ' taken from the row's hidden fields, followed by
                                                            ' two empty rows.
                                                            Strhead = Strhead & "       <td nowrap width='1%' style='text-align:left;height:20px;'>" + DirectCast(.Items(j).FindControl("hidPoNo"), HtmlControls.HtmlInputHidden).Value.Trim() + "</td>"
                                                            Strhead = Strhead & "       <td nowrap width='1%' style='text-align:left;height:20px;'>" + DirectCast(.Items(j).FindControl("hidPodDate"), HtmlControls.HtmlInputHidden).Value.Trim() + "</td>"
                                                            Strhead = Strhead & "</tr>"

                                                            Strhead = Strhead & "<tr>"

                                                            Strhead = Strhead & "</tr>"

                                                            Strhead = Strhead & "<tr>"

                                                            Strhead = Strhead & "</tr>"
                                                            Dim poStoreBLL As New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL
                                                            Dim dtPoDtl As DataTable = New DataTable
                                                            ' Detail lines are fetched per order using the
                                                            ' serial number from the row's hidden field, with
                                                            ' fixed extra arguments.
                                                            dtPoDtl = poStoreBLL.GetPurchaseOrderDetailData(poCslno, "E"c, False, "", "PB")
                                                            For k = 0 To dtPoDtl.Rows.Count - 1
                                                                strDtl = strDtl & "<tr>"
                                                                ' Each detail row holds serial, an empty cell,
                                                                ' description, quantity, rate and value. Numbers use
                                                                ' two decimals with digit grouping off, so 1234.5
                                                                ' renders as 1234.50; a DBNull renders as an empty
                                                                ' cell.
                                                                strDtl = strDtl & "<td style='text-align:left'>" & dtPoDtl.Rows(k)("Sl") & "</td><td></td><td style='text-align:left'>" & dtPoDtl.Rows(k)("ITC_DESC") & ""
                                                                strDtl = strDtl & "</td><td style='text-align:left'> " & If(IsDBNull(dtPoDtl.Rows(k)("pdn_qty")), "", FormatNumber(CDbl(dtPoDtl.Rows(k)("pdn_qty")), 2, TriState.UseDefault, TriState.UseDefault, TriState.False)) & ""
                                                                strDtl = strDtl & "</td><td style='text-align:right'>" & If(IsDBNull(dtPoDtl.Rows(k)("pdn_rate")), "", FormatNumber(CDbl(dtPoDtl.Rows(k)("pdn_rate")), 2, TriState.UseDefault, TriState.UseDefault, TriState.False)) & "</td>"
                                                                strDtl = strDtl & "<td style='text-align:right'>" & If(IsDBNull(dtPoDtl.Rows(k)("pdn_value")), "", FormatNumber(CDbl(dtPoDtl.Rows(k)("pdn_value")), 2, TriState.UseDefault, TriState.UseDefault, TriState.False)) & "</td>"
                                                                strDtl = strDtl & "</tr>"
                                                                ' A DBNull value adds 0 to the total.
                                                                PoTotal = PoTotal + If(IsDBNull(dtPoDtl.Rows(k)("pdn_value")), 0, dtPoDtl.Rows(k)("pdn_value"))
                                                            Next
                                                        End If
                                                    End If
                                                Next
                                            End With
                                            ' FormatNumber with -1 rounds to the regional default
                                            ' number of decimals, and the string is converted back
                                            ' into the Decimal. With two default digits, 1234.567
                                            ' becomes 1234.57.
                                            PoTotal = FormatNumber(PoTotal, -1)
                                            desc = desc.Replace("[GrandTotal]", PoTotal)
                                            Dim REGISTER_TYPE As String = New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL().GetRegType()
                                            ' For register type "U", the total text is split at
                                            ' ".", so 1234.57 gives "1234" and "57" for the
                                            ' data-layer converter. Text with no "." passes "0" as
                                            ' the fraction. Any other type uses this page's
                                            ' NumberToWords.
                                            If REGISTER_TYPE = "U" Then
                                                Dim amt As String() = PoTotal.ToString().Split("."c)
                                                If (amt.Length = 2) Then
                                                    desc = desc.Replace("[GrandTotalWords]", New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL().NumberToWords(amt(0), amt(1), REGISTER_TYPE))
                                                Else
                                                    desc = desc.Replace("[GrandTotalWords]", New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL().NumberToWords(amt(0), "0", REGISTER_TYPE))
                                                End If
                                            Else
                                                desc = desc.Replace("[GrandTotalWords]", NumberToWords(PoTotal))
                                            End If
                                            Strhead = Strhead + "</tbody> "
                                            Strhead = Strhead + "</table>"
                                            Strhead = Strhead + "</div>"
                                            ' The PO table and detail rows fill separate
                                            ' placeholders, so the template decides where each
                                            ' appears.
                                            desc = desc.Replace("[POHEAD]", Strhead)
                                            desc = desc.Replace("[POList]", strDtl)
                                            desc = desc.Replace("[Dear]", "Dear")
                                            desc = desc.Replace("[Supplier]", supplierAdd.Rows(0).Item("suc_name").ToString())

                                            ' When the name is present, the supplier is looked up
                                            ' again by store counter and name to fetch address
                                            ' lines, using only the first row. A null address part
                                            ' becomes a single space.
                                            If Not IsDBNull(supplierAdd.Rows(0).Item("SUC_NAME")) Then
                                                dtsupplierAdd = New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL().GetSupplier(Session("StoreCounter"), supplierAdd.Rows(0).Item("SUC_NAME"), "", True)
                                                desc = desc.Replace("[CLIENTNAME]", supplierAdd.Rows(0).Item("SUC_NAME"))
                                                desc = desc.Replace("[CLIENTADDRESS1]", If(IsDBNull(dtsupplierAdd.Rows(0)("SUC_ADD1")), " ", dtsupplierAdd.Rows(0)("SUC_ADD1")))
                                                desc = desc.Replace("[CLIENTADDRESS2]", If(IsDBNull(dtsupplierAdd.Rows(0)("SUC_ADD2")), " ", dtsupplierAdd.Rows(0)("SUC_ADD2")))
                                                desc = desc.Replace("[CLIENTADDRESS3]", If(IsDBNull(dtsupplierAdd.Rows(0)("SUC_ADD3")), " ", dtsupplierAdd.Rows(0)("SUC_ADD3")))
                                                desc = desc.Replace("[CLIENTADDRESS4]", If(IsDBNull(dtsupplierAdd.Rows(0)("SUC_ADD4")), " ", dtsupplierAdd.Rows(0)("SUC_ADD4")))
                                            Else
                                                desc = desc.Replace("[CLIENTNAME]", " ")
                                                desc = desc.Replace("[CLIENTADDRESS1]", " ")
                                                desc = desc.Replace("[CLIENTADDRESS2]", " ")
                                                desc = desc.Replace("[CLIENTADDRESS3]", " ")
                                                desc = desc.Replace("[CLIENTADDRESS4]", " ")

                                            End If


                                            desc = desc.Replace("[please]", "Please check given approved PO list for your reference.")
                                            desc = desc.Replace("[ThankYou]", "Thanking You,")
                                            desc = desc.Replace("[note]", "Please Note")
                                            desc = desc.Replace("[cmnt]", "1. Add this email id to your address book to avoid result going to spam folder.")

                                            Dim dtSignature As DataTable = New DataTable
                                            ' The signature belongs to the logged-in user in
                                            ' Session("UserCode"), not to the supplier.
                                            dtSignature = StoreBLL.GetPurchaseSignature(System.Web.HttpContext.Current.Session.Item("UserCode"))
                                            If dtSignature.Rows.Count > 0 Then
                                                If Not IsDBNull(dtSignature.Rows(0)("SIG")) Then
                                                    If Not IsDBNull(dtSignature.Rows(0)("SIG")) Then
                                                        ' Only a non-empty byte array that decodes as an
                                                        ' image is embedded, as a base64 PNG data URI. sbd
                                                        ' is cleared first so the tag replaces rather than
                                                        ' appends; if decoding fails, sbd keeps whatever it
                                                        ' held before.
                                                        If CType(dtSignature.Rows(0)("SIG"), Byte()).Length > 0 Then
                                                            Dim myByte As Byte() = CType(dtSignature.Rows(0)("SIG"), Byte())
                                                            If IsValidImage(myByte) Then
                                                                Dim Data As String = "data:image/png;base64," + Convert.ToBase64String(myByte)
                                                                sbd.Clear()
                                                                sbd.AppendLine("<img src='" + Data + "' /> <br/>")
                                                            End If
                                                        End If
                                                    End If
                                                    desc = desc.Replace("[Signature]", sbd.ToString())
                                                Else
                                                    desc = desc.Replace("[Signature]", String.Empty)
                                                End If
                                            Else
                                                desc = desc.Replace("[Signature]", String.Empty)
                                            End If

                                            ' The PDF is rendered from the fully substituted HTML,
                                            ' and the attachment name is built from the supplier
                                            ' name.
                                            Dim PDFGen As New PDFGenerator()
                                            PDFGen.SourceHtmlString = desc
                                            Dim PdfFileName As String = "PO_" & supplierAdd.Rows(0).Item("suc_name").ToString() & ".pdf"
                                            Dim PDFBytes As Byte() = PDFGen.GeneratePdfDocumentAsByte(False)
                                            Dim errorString As String = PDFGen.ErrorString
                                            ' A non-empty ErrorString means PDF generation failed.
                                            ' The error is logged and the same HTML is mailed
                                            ' without an attachment; otherwise the PDF bytes go as
                                            ' an attachment. Either way, a False result from the
                                            ' send throws.
                                            If Trim(errorString).Length > 0 Then
                                                genFn.AddToLogFile("PO PDF : " & errorString, "", "", Nothing)
                                                If genFn.SendMail(supplierAdd.Rows(0).Item("suc_email").ToString(), "Approved Purchase Order", desc, "", "") = False Then
                                                    Throw New Exception("Error on mail sending method.Mail Not Send")
                                                End If
                                                genFn.RunScript(Me, "ShowError('Info','Mail has been sent !');", True)
                                                With rptGRNWiseSearch
                                                    For j = 0 To .Items.Count - 1
                                                        Dim chkAppr1 As CheckBox = DirectCast(.Items(j).FindControl("chkAppprove"), CheckBox)
                                                        If (chkAppr1.Checked = True) Then
                                                            Dim hidSuCodeInner As HtmlControls.HtmlInputHidden = DirectCast(.Items(j).FindControl("hidSuCode"), HtmlControls.HtmlInputHidden)
                                                            If hidSuCodeInner.Value.Trim = suCode Then
                                                                ' Orders are flagged as mailed only after the send
                                                                ' call returned True, for every checked row of this
                                                                ' supplier.
                                                                StoreBLL.UpdatePOApprMailStatus(DirectCast(.Items(j).FindControl("hidpocslno"), HtmlControls.HtmlInputHidden).Value.Trim())
                                                            End If
                                                        End If
                                                    Next
                                                End With
                                            Else
                                                ' The attachment stream wraps the PDF bytes in
                                                ' memory.
                                                Dim PdfFile As Stream = New IO.MemoryStream(PDFBytes)
                                                If genFn.SendAttachedMail(supplierAdd.Rows(0).Item("suc_email").ToString(), "Approved Purchase Order", desc, "", "", True, PdfFile, PdfFileName) = False Then
                                                    Throw New Exception("Error on mail sending method.Mail Not Send")
                                                End If
                                                genFn.RunScript(Me, "ShowError('Info','Mail has been sent !');", True)
                                                With rptGRNWiseSearch
                                                    For j = 0 To .Items.Count - 1
                                                        Dim chkAppr1 As CheckBox = DirectCast(.Items(j).FindControl("chkAppprove"), CheckBox)
                                                        If (chkAppr1.Checked = True) Then
                                                            Dim hidSuCodeInner As HtmlControls.HtmlInputHidden = DirectCast(.Items(j).FindControl("hidSuCode"), HtmlControls.HtmlInputHidden)
                                                            If hidSuCodeInner.Value.Trim = suCode Then
                                                                StoreBLL.UpdatePOApprMailStatus(DirectCast(.Items(j).FindControl("hidpocslno"), HtmlControls.HtmlInputHidden).Value.Trim())
                                                            End If
                                                        End If
                                                    Next
                                                End With

                                            End If
                                        Else
                                            ' Missing email: names build up as "A", then "A, B".
                                            ' The supplier code goes into PoList so its other rows
                                            ' are skipped, and Continue For moves to the next
                                            ' repeater row.
                                            ComSupEMailMISSED = ComSupEMailMISSED & If(ComSupEMailMISSED = "", "", ", ") & SuppName
                                            PoList.Add(suCode)
                                            Continue For
                                        End If
                                    End If
                                    ' The hidden code of this row equals suCode here, so this
                                    ' marks the supplier as mailed.
                                    PoList.Add(DirectCast(.Items(i).FindControl("hidSuCode"), HtmlControls.HtmlInputHidden).Value.Trim())
                                End If
                            End If

                        Next
                    End With

                Next
            End If
            ' String.Count is the character count, so any name in the list triggers the error.
            ' Mails to other suppliers in the same run have already been sent.
            ' JavaScriptStringEncode escapes the names for the script string literal.
            If ComSupEMailMISSED.Count > 0 Then
                genFn.RunScript(Me, "ShowError('Error','Please enter email id for " + HttpUtility.JavaScriptStringEncode(ComSupEMailMISSED) + "! ');", True)
                FillRepeater()
                Exit Sub
            End If
            ' Reached only when no supplier lacked an email; False here means no checked row was
            ' mailed.
            If IsValidEmailId = False Then
                sr.RunScript(Me, "ShowError('Warning','Please select a Purchase Order')", False)
                FillRepeater()
                Exit Sub
            End If
            ' Every exit path rebinds the grid, which clears the checkboxes and refreshes the
            ' ViewState cache.
            FillRepeater()


        Catch ex As Exception
            ' The exception object is logged here and then rethrown so btnSend_ServerClick shows
            ' the failure message.
            genFn.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, "", "", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Spells out an amount using lakh and crore grouping, with the currency name and coin name
    ''' from GetCurrency. The paise part is spelled by calling this function recursively on the
    ''' two-digit fraction and removing the currency name and " Only" from the result.
    ''' </summary>
    Shared Function NumberToWords(ByVal Num As Decimal) As String
        Dim dtCurr As New DataTable
        Dim retString As String
        Dim sb As New StringBuilder()
        ' Formatting to two decimals with grouping off and converting back rounds the amount to
        ' two decimal places.
        Num = FormatNumber(Num, 2, TriState.False, TriState.UseDefault, TriState.False)
        Dim bDec As Decimal
        ' Convert.ToInt32 throws OverflowException for whole amounts above Int32.MaxValue.
        Dim Ruppee As Integer = Convert.ToInt32(Math.Floor(Num))
        Dim n As Integer = Ruppee
        ' After the rounding above, bDec is a whole number from 0 to 99, for example 0.89 gives
        ' 89.
        bDec = (Num - Ruppee) * 100
        Dim i, n1, n2, n3 As Integer
        Dim units() As String
        units = {"", "One ", "Two ", "Three ", "Four ", "Five ", "Six ", "Seven ", "Eight ", "Nine "}
        Dim Teen() As String
        Teen = {"Ten ", "Eleven ", "Twelve ", "Thirteen ", "Fourteen ", "Fifteen ", "Sixteen ", "Seventeen ", "Eighteen ", "Nineteen "}
        Dim Ten() As String
        Ten = {"Twenty ", "Thirty ", "Fourty ", "Fifty ", "Sixty ", "Seventy ", "Eighty ", "Ninety "}
        Dim Hun() As String
        Hun = {"Thousand ", "Lakh ", "Crore "}
        Dim Decimals(4) As Integer
        Dim word As String
        Dim m, x, first, second As Integer

        x = 0
        ' A zero whole part returns "Zero" at once, without the currency or fraction words.
        If (Ruppee = 0) Then
            Return "Zero"
        End If
        'Separating numbers Including Thousand ,Lakh ,Crore
        Decimals(0) = Convert.ToInt32(Math.Floor(n Mod 1000))
        ' Splits n into groups for units, thousands, lakhs and crores. For 1234567,
        ' Decimals(0)=567, Decimals(1)=1234-100*12=34, Decimals(2)=12-100*0=12 and Decimals(3)=0,
        ' which reads as twelve lakh, thirty-four thousand, five hundred and sixty-seven.
        Decimals(1) = Math.Floor(n / 1000)
        Decimals(2) = Math.Floor(n / 100000)
        Decimals(1) = Convert.ToInt32(Math.Floor(Decimals(1) - (100 * Decimals(2))))
        Decimals(3) = Math.Floor(n / 10000000)
        Decimals(2) = Convert.ToInt32(Math.Floor(Decimals(2) - (100 * Decimals(3))))

        ' x becomes the highest non-zero group, so spelling starts at the largest unit.
        For groupNo As Integer = 3 To 0 Step -1
            If Decimals(groupNo) <> 0 Then
                x = groupNo
                Exit For
            End If
        Next

        For _i As Integer = x To 0 Step -1
            If Decimals(_i) <> 0 Then
                'Converting numbers below Thousand
                n3 = Convert.ToInt32(Math.Floor(Decimals(_i) Mod 10))
                ' For a group of 567: n3=7, m=56 and then 56-10*5=6, n2=5, which yields "Five
                ' Hundred ", " and ", "Sixty " and "Seven ".
                m = Math.Floor(CDbl(Decimals(_i) / 10))
                n2 = Math.Floor(CDbl(Decimals(_i) / 100))
                m = m - 10 * n2

                If (n2 > 0) Then
                    sb.Append(units(n2) & "Hundred ")

                End If
                ' The thousand, lakh or crore word is added only inside this block, after the tens
                ' and units words. A units group of exactly 500 therefore adds just "Five Hundred
                ' ".
                If (n3 > 0 Or m > 0) Then
                    If (n2 > 0) Then
                        sb.Append(" and ")
                    End If

                    ' m=0 gives units only; m=1 indexes the teens by the units digit, so 13 gives
                    ' "Thirteen "; m>=2 picks the tens word at m-2 and adds the units word.
                    If (m = 0) Then
                        sb.Append(units(n3))
                    ElseIf (m = 1) Then
                        sb.Append(Teen(n3))
                    Else
                        sb.Append(Ten(m - 2) + units(n3))
                    End If

                    If (_i <> 0) Then

                        sb.Append(Hun(_i - 1))

                    End If

                End If

            End If
        Next

        retString = ""

        ' The currency row is read on every call, including the recursive call for the fraction,
        ' and only its first row is used.
        dtCurr = New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL().GetCurrency()

        Dim dec As String = ""
        If (bDec > 0) Then
            Dim dd As String = ""
            Dim tc As String = ""
            ' The recursive call always gets a value from 1 to 99, so it returns "<currency>
            ' <words>  Only". For 50, stripping the currency and " Only" leaves "Fifty".
            dd = NumberToWords(bDec)
            If (dd.Contains(" Only")) Then

                tc = dd.Replace(dtCurr.Rows(0)("CURRANCY").ToString(), "").Trim
                dec = tc.Replace(" Only", "").Trim

            Else
                dec = dd
            End If
        End If

        If (dec.Trim.Length > 0) Then
            ' With a fraction: currency, the whole-part words, "and", the fraction words, then the
            ' coin name and " Only". Without a fraction, the coin part is left out.
            retString = dtCurr.Rows(0)("CURRANCY").ToString() + " " & sb.ToString() & "and " & dec & " " & dtCurr.Rows(0)("COINNOTATION").ToString() + " Only"
        Else
            retString = dtCurr.Rows(0)("CURRANCY").ToString() + " " & sb.ToString() & " Only"
        End If
        Return retString
    End Function
    ''' <summary>
    ''' Checks whether the bytes decode as an image through System.Drawing. An ArgumentException,
    ''' which also covers ArgumentNullException when bytes is Nothing, is logged and gives False.
    ''' Other exception types are not caught and reach the caller.
    ''' </summary>
    Public Shared Function IsValidImage(ByVal bytes As Byte()) As Boolean
        Dim gen As New GenFunction
        Try
            Using ms As New MemoryStream(bytes)
                System.Drawing.Image.FromStream(ms)
            End Using
        Catch ex As ArgumentException
            gen.AddToLogFile("Method Name : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception Name: " + ex.Message + " Exception Source : " + ex.Source, "", "", Nothing)
            Return False
        End Try
        Return True
    End Function
End Class
