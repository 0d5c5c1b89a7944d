Namespace Cylaza.Mediware.CAS.Domain

    Public Class PharmacyStoreBLL

        ' Decimal places of the signed-in hospital.
        Public Function GetInventorySettingsForHospital() As DataTable
            ' HoCode comes from the session; if it is missing it binds as NULL, and ho_code = NULL
            ' matches no row, so the table comes back empty.
            Return DataAccess.GetTable("SELECT hon_decimal, hon_inventorydecimal FROM hospital WHERE ho_code = @p0", HttpContext.Current.Session("HoCode"))
        End Function

        ' Approved purchase orders of the hospital dated from..to; status "" takes every mail status.
        Public Function POListAfterApproval(ByVal fromDate As DateTime, ByVal toDate As DateTime, ByVal status As String, ByVal hoCode As String) As DataTable
            ' Only approved orders (po_status 'A') of this hospital are taken; .Date drops the
            ' times and BETWEEN keeps both ends, so orders dated exactly fromDate or toDate are
            ' listed, sorted by date and then number.
            Return DataAccess.GetTable("SELECT po.po_cslno, po.po_no, to_char(po.po_date, 'DD/MM/YYYY') AS po_date, po.su_code, s.suc_name " &
                "FROM purchase_order po JOIN supplier s ON s.su_code = po.su_code WHERE po.po_status = 'A' AND po.ho_code = @p0 " &
                "AND po.po_date BETWEEN @p1 AND @p2 AND (@p3 = '' OR po.po_mail_status = @p3) ORDER BY po.po_date, po.po_no", hoCode, fromDate.Date, toDate.Date, status)
        End Function

        Public Function GetSupplierEmail(ByVal suCode As String) As DataTable
            Return DataAccess.GetTable("SELECT suc_name, suc_email FROM supplier WHERE su_code = @p0", suCode)
        End Function

        Public Function GetSupplier(ByVal storeCounter As String, ByVal supplierName As String, ByVal supplierCode As String, ByVal active As Boolean) As DataTable
            Return DataAccess.GetTable("SELECT * FROM supplier WHERE suc_name = @p0", supplierName)
        End Function

        Public Function GetPurchaseOrderDetailData(ByVal poCslno As String, ByVal mode As Char, ByVal pending As Boolean, ByVal itemCode As String, ByVal purpose As String) As DataTable
            Return DataAccess.GetTable("SELECT row_number() OVER (ORDER BY pdn_slno) AS sl, itc_desc, pdn_qty, pdn_rate, pdn_value " &
                "FROM purchase_order_detail WHERE po_cslno = @p0 ORDER BY pdn_slno", CInt(poCslno))
        End Function

        Public Function GetRegType() As String
            ' Takes the first column of the first row, so an empty store_settings throws because
            ' Rows(0) does not exist.
            Return DataAccess.GetTable("SELECT register_type FROM store_settings").Rows(0)(0).ToString()
        End Function

        Public Function GetCurrency() As DataTable
            Return DataAccess.GetTable("SELECT currancy, coinnotation FROM store_settings")
        End Function

        Public Function GetPurchaseSignature(ByVal userCode As String) As DataTable
            Return DataAccess.GetTable("SELECT sig FROM purchase_signature WHERE user_code = @p0", userCode)
        End Function

        Public Function UpdatePOApprMailStatus(ByVal poCslno As String) As Integer
            ' Returns the number of rows changed, 0 when no order has that number.
            Return DataAccess.Execute("UPDATE purchase_order SET po_mail_status = 'Y' WHERE po_cslno = @p0", CInt(poCslno))
        End Function

        ' An amount in words with the whole part grouped in thousands and millions:
        ' "<currency> <whole> and <fraction> <coin> Only". The fraction holds the digits after the point.
        Public Function NumberToWords(ByVal whole As String, ByVal fraction As String, ByVal regType As String) As String
            Dim currency As DataRow = GetCurrency().Rows(0)
            ' Pads with "0" and keeps two digits: "5" gives 50, "05" gives 5, "" gives 0 and "567"
            ' gives 56; a non-digit makes CInt throw.
            Dim coins As Integer = CInt(Left(fraction & "0", 2))
            ' CLng throws on a non-numeric whole; 0 is spelled Zero here because Words(0) returns
            ' an empty string.
            Dim text As String = currency("currancy").ToString() & " " & If(CLng(whole) = 0, "Zero", Words(CLng(whole)))
            ' When coins is 0 the coin part is left out; with "1234" and "5" the result is "Rupees
            ' One Thousand Two Hundred Thirty Four and Fifty Paise Only".
            If coins > 0 Then text = text & " and " & Words(coins) & " " & currency("coinnotation").ToString()
            Return text & " Only"
        End Function

        ''' <summary>
        ''' Recurses on millions, thousands and hundreds, and Trim drops the space left when a
        ''' remainder is 0, so 1200 gives "One Thousand Two Hundred" and 1000 gives "One Thousand".
        ''' From 1,000,000,000 up, the millions count is itself worded, so 2,000,000,000 gives "Two
        ''' Thousand Million". A negative n throws at units.
        ''' </summary>
        Private Shared Function Words(ByVal n As Long) As String
            Dim units() As String = {"", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten", "Eleven", "Twelve",
                                     "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
            Dim tens() As String = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}
            If n >= 1000000 Then Return (Words(n \ 1000000) & " Million " & Words(n Mod 1000000)).Trim()
            If n >= 1000 Then Return (Words(n \ 1000) & " Thousand " & Words(n Mod 1000)).Trim()
            If n >= 100 Then Return (units(CInt(n \ 100)) & " Hundred " & Words(n Mod 100)).Trim()
            ' Values from 20 to 99 take tens(n \ 10) and then units(n Mod 10), trimmed so that 40
            ' gives "Forty".
            If n >= 20 Then Return (tens(CInt(n \ 10)) & " " & units(CInt(n Mod 10))).Trim()
            Return units(CInt(n))
        End Function
    End Class
End Namespace
