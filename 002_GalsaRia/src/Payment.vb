' Reads customer payment records and flags them as exported. Queries cover the Payment table and
' the PaymentHeader/PaymentDetail pair, joined where needed to Customer, Sales, ARHeader and the
' transfer-money tables, and they fill DataSets or return single values. Each database method
' builds its SQL in the inherited cmdText field and only then calls an inherited helper
' (Fill_DataSet, Execute_NonQuery or an Execute_Scalar_ variant), so cmdText must be complete
' before that call. The export readers keep headers with PaymentStatus 'P' and, on request, only
' rows whose Export is 0 or NULL. The PaymentHeader and TransMoneyHeader setters change only rows
' still in that state, so a flagged row is never flagged again. Option Compare Text makes string
' comparisons in this file case-insensitive.
Option Compare Text

Public Class Payment
    Inherits Database

    ' Transfer lines summed per document and invoice, so that an invoice on several lines of one
    ' transfer document meets each payment line once and no amount is counted twice.
    Private Const TransMoneyDetail_ByInvoice As String = "(SELECT DocNo, InvNo, SUM(NetAmt) AS NetAmt, SUM(TransferAmt) AS TransferAmt FROM TransMoneyDetail GROUP BY DocNo, InvNo)"

    ''' <summary>
    ''' Field names follow the PaymentDetail columns that Select_Detail_Cheque_Export_Express reads
    ''' (PaymentNo, InvNo, PaymentType, CheqNo, CheqDate, BankCode, PaymentAmt, PayInBank), plus
    ''' company, branch and document keys.
    ''' </summary>
    Public Structure DETAIL
        Friend IsRecord As Boolean
        Friend PaymentNo, InvNo As String
        Friend PaymentType, CheqNo, CheqDate, BankCode As String
        Friend PaymentAmt As Double
        Friend PayInBank As String
        Friend CompanyID As String
        Friend BranchCode As String
        Friend DocCode As String
        Friend New_PaymentNo As String
        Friend PrefixCode As String
        Friend Status As String
        Friend TimeIn, TimeOut As String
    End Structure

    ''' <summary>
    ''' Per-invoice row: InvAmt sits where Select_Detail_Inv returns the summed PaymentAmt for one
    ''' PaymentNo and InvNo.
    ''' </summary>
    Public Structure DETAIL_INV
        Friend IsRecord As Boolean
        Friend PaymentNo As String
        Friend Seq As Integer
        Friend InvNo As String
        Friend InvAmt As Double
        Friend CompanyID As String
        Friend BranchCode As String
        Friend DocCode As String
        Friend PaymentCode As String
        Friend New_PaymentNo As String
        Friend PrefixCode As String
        Friend Status As String
        Friend TimeIn, TimeOut As String
    End Structure

    ''' <summary>
    ''' Per-payment-method row. It matches the grouping columns of Select_Detail_Pay, with CheqBank
    ''' standing where that query returns BankCode.
    ''' </summary>
    Public Structure DETAIL_PAY
        Friend IsRecord As Boolean
        Friend PaymentNo As String
        Friend Seq As Integer
        Friend PaymentType As String
        Friend CheqNo As String
        Friend CheqDate As String
        Friend CheqBank As String
        Friend PayInBank As String
        Friend PaymentAmt As Double
        Friend CompanyID As String
        Friend BranchCode As String
        Friend DocCode As String
        Friend PaymentCode As String
        Friend New_PaymentNo As String
        Friend PrefixCode As String
        Friend Status As String
        Friend TimeIn, TimeOut As String
    End Structure

    ''' <summary>
    ''' Field names follow the PaymentHeader columns that Select_Header_Export_Express reads, plus
    ''' VanNo, which that query takes from Sales rather than from the header.
    ''' </summary>
    Public Structure HEADER
        Friend IsRecord As Boolean
        Friend PaymentNo As String
        Friend PaymentDate As String
        Friend SalesNo As String
        Friend CustNo As String
        Friend TotalCash As Double
        Friend TotalCheq As Double
        Friend TotalDraff As Double
        Friend TotalTransfer As Double
        Friend TotalCoupon As Double
        Friend TotalDiscNote As Double
        Friend TotalOther As Double
        Friend TotalDisc As Double
        Friend PaymentStatus As String
        Friend PaymentCode As String
        Friend CompanyID As String
        Friend BranchCode As String
        Friend DocCode As String
        Friend VanNo As String
        Friend TotalPayment As Double
        Friend TotalInvoice As Double
        Friend New_PaymentNo As String
        Friend PrefixCode As String
        Friend Status As String
        Friend TimeIn, TimeOut As String
    End Structure

    ''' <summary>
    ''' Moves payment rows of one invoice from one customer number to another. Rows of the invoice
    ''' that carry any other CustNo are left alone, and the result is the count held in
    ''' recordAffect.
    ''' </summary>
    Public Function EditCustNoOfPayment(ByVal iInvNo As String, ByVal iOldCustNo As String, ByVal iNewCustNo As String) As Int16
        Try
            cmdText = "UPDATE Payment SET "
            cmdText = cmdText & " CustNo = " & CSQ(iNewCustNo)
            cmdText = cmdText & " WHERE CustNo = " & CSQ(iOldCustNo)
            cmdText = cmdText & " AND InvNumber = " & CSQ(iInvNo)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to Payment!" & vbNewLine & ex.Message, "EditCustNoOfPayment", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' The date bounds are compared with the first ten characters of last_modified as text. Callers
    ''' must pass them in that same textual form, and BETWEEN keeps rows equal to either bound.
    ''' </summary>
    Public Function GetPaymentByTime(ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT p.SalesNo, p.CustNo, c.CustName, c.OneTime, p.InvNumber, p.PayDate, p.CheqNo, p.CheqDate, p.CheqAmt, p.BankCode, p.BranchCode, p.PayType, p.PayAmt, p.PayDisc, p.PayNet, p.PayStatus"
            cmdText &= " FROM Payment p"
            ' With the inner join, a payment whose CustNo has no Customer row drops out of the
            ' result.
            cmdText &= " INNER JOIN Customer c ON p.CustNo = c.CustNo"
            cmdText &= " WHERE left(p.last_modified, 10) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            cmdText &= " ORDER BY p.SalesNo, p.PayDate, p.CustNo"
            Fill_DataSet(ds, "Payment")
        Catch ex As Exception
            MessageBox.Show("Could not read payment data!" & vbNewLine & ex.Message, "GetPaymentByTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Same selection as GetPaymentByTime, narrowed to one SalesNo before the last_modified range
    ''' is applied.
    ''' </summary>
    Public Function GetPaymentBySalesByTime(ByVal iSalesNo As String, ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT p.SalesNo, p.CustNo, c.CustName, c.OneTime, p.InvNumber, p.PayDate, p.CheqNo, p.CheqDate, p.CheqAmt, p.BankCode, p.BranchCode, p.PayType, p.PayAmt, p.PayDisc, p.PayNet, p.PayStatus"
            cmdText &= " FROM Payment p"
            cmdText &= " INNER JOIN Customer c ON p.CustNo = c.CustNo"
            cmdText &= " WHERE p.SalesNo = " & CSQ(iSalesNo)
            cmdText &= " AND left(p.last_modified, 10) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            cmdText &= " ORDER BY p.SalesNo, p.PayDate, p.CustNo"
            Fill_DataSet(ds, "Payment")
        Catch ex As Exception
            MessageBox.Show("Could not read payment data!" & vbNewLine & ex.Message, "GetPaymentBySalesByTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists each distinct PayDate once, in ascending order, for payments whose SalesNo lies in the
    ''' inclusive range. The range uses the column's text ordering, not a numeric one.
    ''' </summary>
    Public Function GetPayDateBySalesRange(ByVal iFromSalesNo As String, ByVal iToSalesNo As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT PayDate"
            cmdText &= " FROM Payment"
            cmdText &= " WHERE SalesNo Between " & CSQ(iFromSalesNo) & " And " & CSQ(iToSalesNo)
            cmdText &= " GROUP BY PayDate"
            cmdText &= " ORDER BY PayDate Asc"
            Fill_DataSet(ds, "PayDate")
        Catch ex As Exception
            MessageBox.Show("Could not read payment data!" & vbNewLine & ex.Message, "GetPayDateBySalesRange", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' One row per matching PaymentDetail line, carrying the header totals of its payment. A
    ''' payment with two lines for the invoice therefore repeats those totals on both rows.
    ''' </summary>
    Public Function GetPaymentByCustByInv(ByVal iCustNo As String, ByVal iInvNumber As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT h.PaymentNo, h.PaymentDate, h.SalesNo, h.CustNo, h.TotalCash, h.TotalCheq, h.TotalDraff, h.TotalTransfer, h.TotalDisc, d.InvNo, d.PaymentType, d.CheqNo, d.CheqDate, d.BankCode, d.PaymentAmt FROM PaymentHeader h INNER JOIN PaymentDetail d ON h.PaymentNo = d.PaymentNo WHERE h.CustNo = " & CSQ(iCustNo) & " AND d.InvNo = " & CSQ(iInvNumber) & " ORDER BY InvNo"
            Fill_DataSet(ds, "Payment")
        Catch ex As Exception
            MessageBox.Show("Could not read payment data!" & vbNewLine & ex.Message, "GetPaymentByCustByInv", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' When iModifiedOnly is False, every payment in the PayDate range is returned whatever its
    ''' Export value. When it is True, only rows never flagged (Export 0 or NULL) are kept.
    ''' </summary>
    Public Function GetPaymentByDate(ByVal iFromDate As String, ByVal iToDate As String, ByVal iModifiedOnly As Boolean) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT CustNo, InvNumber, PayDate, CheqNo, CheqDate, CheqAmt"
            cmdText &= ", BankCode, BranchCode, PayType, InvDate, SalesNo, PayAmt, PayDisc, PayNet, PayStatus, Pass"
            cmdText &= " FROM Payment"
            cmdText &= " WHERE PayDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate)
            If iModifiedOnly Then cmdText &= " AND (Export = 0 Or Export IS NULL)"
            cmdText &= " ORDER BY CustNo,InvNumber,PayDate,CheqNo"
            Fill_DataSet(ds, "Payment")
        Catch ex As Exception
            MessageBox.Show("Could not read payment data!" & vbNewLine & ex.Message, "GetPaymentByDate", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Unlike the PaymentHeader setters below, this sets Export on every Payment row in the PayDate
    ''' range, whether or not it was already flagged. last_modified is assigned its own current
    ''' value, the column GetPaymentByTime filters on.
    ''' </summary>
    Public Function UpdateExportFlag(ByVal iFromDate As String, ByVal iToDate As String, ByVal iExport As Int16) As Int16
        Try
            cmdText = "UPDATE Payment SET Export = " & iExport
            cmdText &= ", last_modified = last_modified"
            cmdText &= " WHERE PayDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag (Payment)!" & vbNewLine & ex.Message, "UpdateExportFlag", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Flags one header and stamps ExportedDate only if it is still unexported. A second call for
    ''' the same PaymentNo changes nothing yet still returns True; only an exception gives False.
    ''' </summary>
    Friend Function Export_Document(ByVal xPaymentNo As String) As Boolean
        Try
            cmdText = " UPDATE PaymentHeader SET Export = 1 ,ExportedDate = GETDATE() WHERE PaymentNo = " & CSQ(xPaymentNo) & " AND (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Export_Document = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Export_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Export_Document = False
        End Try
    End Function

    ''' <summary>
    ''' Fills and returns the same DataSet the caller passed in, with posted headers (PaymentStatus
    ''' 'P') joined to Sales for VanNo. A header whose SalesNo has no Sales row is left out.
    ''' </summary>
    Friend Function Select_Header_Export_Express(ByRef dsData As DataSet, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT P.PaymentNo,P.PaymentDate,P.SalesNo,P.CustNo,P.TotalCash,P.TotalCheq,P.TotalDraff,P.TotalTransfer,P.TotalCoupon,P.TotalDiscNote,P.TotalOther,P.TotalDisc " & _
                      ",P.PaymentStatus,P.PaymentCode ,S.VanNo FROM PaymentHeader P INNER JOIN Sales S ON P.SalesNo = S.SalesNo WHERE P.PaymentStatus = 'P'"
            If iModifiedOnly Then cmdText &= " AND (P.Export = 0 Or P.Export IS NULL)"
            ' Called while cmdText still ends in its WHERE conditions and before ORDER BY is
            ' appended, with the "P." prefix for the header alias.
            Filter_Security_Branch(cmdText, False, "P.")
            cmdText &= " ORDER BY P.PaymentNo"
            Fill_DataSet(dsData, "PaymentHeader")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Header_Export_Express", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Gives at most two rows per invoice. All positive non-CN lines are summed under the label
    ''' 'CA', whatever their real type, and positive CN lines are summed separately. For example, CA
    ''' 100, CQ 50 and CN 20 on INV1 give (INV1,'CA',150) and (INV1,'CN',20). Lines of zero or
    ''' negative amount are dropped. The two halves never share a PaymentType, so UNION removes
    ''' nothing between them, and the closing ORDER BY sorts the combined result.
    ''' </summary>
    Friend Function Select_Detail_Invoice_Export_Express(ByRef dsData As DataSet, ByVal xPaymentNo As String) As DataSet
        Try
            cmdText = " SELECT PaymentNo,InvNo,'CA' AS PaymentType,SUM(PaymentAmt) AS PaymentAmt FROM PaymentDetail WHERE PaymentNo = " & CSQ(xPaymentNo) & " AND PaymentType <> 'CN' AND PaymentAmt > 0 GROUP BY PaymentNo,InvNo " & _
                      "UNION " & _
                      " SELECT PaymentNo,InvNo,PaymentType,SUM(PaymentAmt) AS PaymentAmt FROM PaymentDetail WHERE PaymentNo = " & CSQ(xPaymentNo) & " AND PaymentType = 'CN' AND PaymentAmt > 0 GROUP BY PaymentNo,InvNo,PaymentType " & _
                      "ORDER BY PaymentNo,InvNo"
            Fill_DataSet(dsData, "PaymentDetail")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Detail_Invoice_Export_Express", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Unlike the invoice query, these lines are not summed. Each CQ, CR or TR line comes back as
    ''' its own row with its cheque and bank details.
    ''' </summary>
    Friend Function Select_Detail_Cheque_Export_Express(ByRef dsData As DataSet, ByVal xPaymentNo As String) As DataSet
        Try
            cmdText = " SELECT PaymentNo,InvNo,PaymentType,CheqNo,CheqDate,BankCode,PaymentAmt,PayInBank FROM PaymentDetail WHERE PaymentNo = " & CSQ(xPaymentNo) & " AND PaymentType IN ('CQ','CR','TR')"
            Fill_DataSet(dsData, "PaymentDetail")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Detail_Cheque_Export_Express", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' The HAVING filter is on a grouped column, so it keeps the same rows a WHERE would. The
    ''' result is one row per invoice of the payment, with all its line amounts summed, negatives
    ''' and CN lines included.
    ''' </summary>
    Friend Function Select_Detail_Inv(ByRef dsData As DataSet, ByVal iPaymentNo As String) As DataSet
        Try
            cmdText = " SELECT PaymentNo,InvNo,SUM(PaymentAmt) AS PaymentAmt FROM PaymentDetail GROUP BY PaymentNo,InvNo HAVING PaymentNo = " & CSQ(iPaymentNo) & " ORDER BY PaymentNo,InvNo"
            Fill_DataSet(dsData, "PaymentDetailInv")
        Catch ex As Exception
            MessageBox.Show("Could not read PaymentDetailInv data!" & vbNewLine & ex.Message, "Select_Detail_Inv", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Lines sharing type, cheque number, bank, cheque date and pay-in bank collapse into one row.
    ''' Two CA lines of 30 and 70 with the same (or NULL) cheque fields give one CA row of 100.
    ''' </summary>
    Friend Function Select_Detail_Pay(ByRef dsData As DataSet, ByVal iPaymentNo As String) As DataSet
        Try
            cmdText = " SELECT PaymentNo,PaymentType,CheqNo,BankCode,CheqDate,PayInBank,SUM(PaymentAmt) AS PaymentAmt FROM PaymentDetail GROUP BY PaymentNo,PaymentType,CheqNo,BankCode,CheqDate,PayInBank HAVING PaymentNo = " & CSQ(iPaymentNo) & " ORDER BY PaymentNo,PaymentType"
            Fill_DataSet(dsData, "PaymentDetailPay")
        Catch ex As Exception
            MessageBox.Show("Could not read PaymentDetailPay data!" & vbNewLine & ex.Message, "Select_Detail_Pay", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Excludes CN lines. A payment covering several invoices yields several distinct rows, of
    ''' which only the single value Execute_Scalar_String hands back is returned. Any error gives
    ''' "".
    ''' </summary>
    Friend Function Get_InvNo(ByVal iPaymentNo As String) As String
        Get_InvNo = ""
        Try
            cmdText = " SELECT DISTINCT InvNo FROM PaymentDetail WHERE PaymentNo = " & CSQ(iPaymentNo) & " AND PaymentType <> 'CN'"
            Get_InvNo = Execute_Scalar_String()
        Catch ex As Exception
            Get_InvNo = ""
        End Try
    End Function

    ''' <summary>
    ''' Flags every unexported PaymentHeader row in the table, with no payment, date or branch
    ''' filter. Called with iExport = 0, it only turns NULL flags into 0.
    ''' </summary>
    Friend Function Update_ExportFlag(ByVal iExport As Int16) As Boolean
        Dim xRecord As Int16 = 0
        Try
            cmdText = " UPDATE PaymentHeader SET Export = " & iExport & ", last_modified = last_modified WHERE (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Update_ExportFlag = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & vbNewLine & ex.Message, "Update_ExportFlag", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Update_ExportFlag = False
        End Try
    End Function

    ''' <summary>
    ''' Single-payment form of the setter above. It returns True even when the payment was already
    ''' flagged and so no row changed.
    ''' </summary>
    Friend Function Update_ExportFlag(ByVal iPaymentNo As String, ByVal iExport As Int16) As Boolean
        Dim xRecord As Int16 = 0
        Try
            cmdText = " UPDATE PaymentHeader SET Export = " & iExport & ", last_modified = last_modified WHERE PaymentNo = " & CSQ(iPaymentNo) & " AND (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Update_ExportFlag = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & vbNewLine & ex.Message, "Update_ExportFlag", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Update_ExportFlag = False
        End Try
    End Function

    ''' <summary>
    ''' iStringPaymentNo must already be a comma-separated list of quoted literals such as
    ''' 'P1','P2'. Checked_InList throws ArgumentException for any other shape, which lands in the
    ''' Catch below and makes the method return False.
    ''' </summary>
    Friend Function Update_ExportFlag_by_string(ByVal iStringPaymentNo As String, ByVal iExport As Int16) As Boolean
        Dim xRecord As Int16 = 0
        Try
            cmdText = " UPDATE PaymentHeader SET Export = " & iExport & ", last_modified = last_modified WHERE PaymentNo IN (" & Checked_InList(iStringPaymentNo) & ") AND (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Update_ExportFlag_by_string = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & vbNewLine & ex.Message, "Update_ExportFlag_by_string", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Update_ExportFlag_by_string = False
        End Try
    End Function

    ''' <summary>
    ''' PaymentDate is matched for equality against the given text, so only headers of exactly that
    ''' one date are flagged.
    ''' </summary>
    Friend Function Update_ExportFlag_ByDate(ByVal iPaymentDate As String, ByVal iExport As Int16) As Boolean
        Dim xRecord As Int16 = 0
        Try
            cmdText = " UPDATE PaymentHeader SET Export = " & iExport & ", last_modified = last_modified WHERE PaymentDate = " & CSQ(iPaymentDate) & " AND (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Update_ExportFlag_ByDate = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & vbNewLine & ex.Message, "Update_ExportFlag", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Update_ExportFlag_ByDate = False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the PaymentHeader setters, this stamps ExportedDate with the server time and leaves
    ''' last_modified out of the statement.
    ''' </summary>
    Friend Function Update_ExportFlag_TransferMoney(ByVal iDocNo As String, ByVal iExport As Int16) As Boolean
        Dim xRecord As Int16 = 0
        Try
            cmdText = " UPDATE TransMoneyHeader SET Export = " & iExport & " ,ExportedDate = GETDATE() WHERE DocNo = " & CSQ(iDocNo) & " AND (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Update_ExportFlag_TransferMoney = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & vbNewLine & ex.Message, "Update_ExportFlag", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Update_ExportFlag_TransferMoney = False
        End Try
    End Function

    ''' <summary>
    ''' List form of the transfer setter. It keeps last_modified at its own value and, unlike the
    ''' single-document form, sets no ExportedDate.
    ''' </summary>
    Friend Function Update_ExportFlag_TransferMoney_string(ByVal iStringTransferNo As String, ByVal iExport As Int16) As Boolean
        Dim xRecord As Int16 = 0
        Try
            cmdText = " UPDATE TransMoneyHeader SET Export = " & iExport & ", last_modified = last_modified WHERE DocNo IN (" & Checked_InList(iStringTransferNo) & ") AND (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Update_ExportFlag_TransferMoney_string = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & vbNewLine & ex.Message, "Update_ExportFlag", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Update_ExportFlag_TransferMoney_string = False
        End Try
    End Function

    ''' <summary>
    ''' Scans the text once and returns it unchanged only if it is one or more single-quoted
    ''' literals, each optionally prefixed N or n, separated by commas, with whitespace allowed
    ''' around each item. Nothing, an empty or blank string, a missing closing quote, or a trailing
    ''' comma all throw ArgumentException. For example, " N'A1' , 'B''2'" passes, while "'A1',",
    ''' "A1" and "'A1' 'B2'" throw.
    ''' </summary>
    Private Shared Function Checked_InList(ByVal iList As String) As String
        If iList Is Nothing Then Throw New ArgumentException("Invalid document number list.")
        Dim i As Integer = 0
        Do
            While i < iList.Length AndAlso Char.IsWhiteSpace(iList(i))
                i += 1
            End While
            ' The optional N prefix is skipped here, so the next character must be the opening
            ' quote.
            If i < iList.Length AndAlso (iList(i) = "N"c OrElse iList(i) = "n"c) Then i += 1
            If i >= iList.Length OrElse iList(i) <> "'"c Then Throw New ArgumentException("Invalid document number list.")
            i += 1
            Do
                If i >= iList.Length Then Throw New ArgumentException("Invalid document number list.")
                If iList(i) = "'"c Then
                    ' A doubled quote inside a literal is an escaped quote and stays inside the
                    ' item; a single quote closes the item.
                    If i + 1 < iList.Length AndAlso iList(i + 1) = "'"c Then
                        i += 2
                    Else
                        i += 1
                        Exit Do
                    End If
                Else
                    i += 1
                End If
            Loop
            While i < iList.Length AndAlso Char.IsWhiteSpace(iList(i))
                i += 1
            End While
            ' Running out of text right after a closed literal is the only way the outer loop ends
            ' without throwing.
            If i >= iList.Length Then Exit Do
            If iList(i) <> ","c Then Throw New ArgumentException("Invalid document number list.")
            i += 1
        Loop
        Return iList
    End Function

    ''' <summary>
    ''' Matches with trailing spaces trimmed on both sides, so 'P1 ' finds 'P1'. Leading spaces in
    ''' the stored column still prevent a match. On any error, including a Nothing argument whose
    ''' Trim throws, the payment number passed in is returned instead of "".
    ''' </summary>
    Friend Function Get_InvoiceNo(ByVal iPaymentNo As String) As String
        Get_InvoiceNo = ""
        Try
            cmdText = " SELECT DISTINCT InvNo FROM PaymentDetail WHERE RTRIM(PaymentNo) = " & CSQ(iPaymentNo.Trim) & " AND PaymentType <> 'CN'"
            Get_InvoiceNo = Execute_Scalar_String()
        Catch ex As Exception
            Get_InvoiceNo = iPaymentNo
        End Try
    End Function

    ''' <summary>
    ''' Sums every line of the payment, CN and negative lines included, so it can differ from the
    ''' non-CN figures of the export queries. Any error gives 0.
    ''' </summary>
    Friend Function Get_TotalInvoice(ByVal iPaymentNo As String) As Double
        Get_TotalInvoice = 0
        Try
            cmdText = " SELECT SUM(PaymentAmt) FROM PaymentDetail WHERE PaymentNo = " & CSQ(iPaymentNo)
            Get_TotalInvoice = Execute_Scalar_Double()
        Catch ex As Exception
            Get_TotalInvoice = 0
        End Try
    End Function

    ''' <summary>
    ''' Looks up the DocCode of the ARHeader document whose number matches the invoice after
    ''' trailing spaces are trimmed; any error gives "".
    ''' </summary>
    Friend Function Get_Invoice_DocCode(ByVal iInvNo As String) As String
        Get_Invoice_DocCode = ""
        Try
            cmdText = " SELECT DISTINCT DocCode FROM ARHeader WHERE RTRIM(DocNo) = " & CSQ(iInvNo.Trim)
            Get_Invoice_DocCode = Execute_Scalar_String()
        Catch ex As Exception
            Get_Invoice_DocCode = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per combination of the invoice's posted payment header and transfer
    ''' document. An invoice that sits on two transfer documents therefore gives two rows. The
    ''' Export conditions are appended to the inner joins' ON clauses, where they filter exactly as
    ''' a WHERE would.
    ''' </summary>
    Friend Function Select_Detail_ByTransferMoney_Export(ByRef dsData As DataSet, ByVal iInvNo As String, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT D.InvNo,SUM(D.PaymentAmt) AS InvoiceAmount " & _
                      ",H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc " & _
                      ",TD.NetAmt,TD.TransferAmt " & _
                      ",TH.DocNo,TH.DocDate " & _
                      "FROM PaymentDetail D " & _
                      "INNER JOIN PaymentHeader H ON D.PaymentNo = H.PaymentNo AND H.PaymentStatus = 'P'"
            If iModifiedOnly Then cmdText &= " AND (H.Export = 0 Or H.Export IS NULL)"
            ' Payment lines of 30 and 70 for INV1 meet the one grouped TD row and give
            ' InvoiceAmount 100. Against two raw transfer lines for INV1 the same lines would sum
            ' to 200.
            cmdText &= " INNER JOIN " & TransMoneyDetail_ByInvoice & " TD ON D.InvNo = TD.InvNo " & _
                       "INNER JOIN TransMoneyHeader TH ON TD.DocNo = TH.DocNo"
            If iModifiedOnly Then cmdText &= " AND (TH.Export = 0 Or TH.Export IS NULL)"
            cmdText &= " GROUP BY D.InvNo,H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc ,TD.NetAmt,TD.TransferAmt ,TH.DocNo,TH.DocDate " & _
                       "HAVING D.InvNo = " & CSQ(iInvNo) & " " & _
                       "ORDER BY TH.DocDate,H.SalesNo,H.CustNo,D.InvNo"
            Fill_DataSet(dsData, "PaymentDetail")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Detail_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Only CA and CQ lines of posted headers are read, summed per cheque, invoice, type and
    ''' payment, with Sales supplying PaymentCode.
    ''' </summary>
    Friend Function Select_Header_Export(ByRef dsData As DataSet, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT D.CheqNo,D.CheqDate,D.BankCode,D.InvNo,D.PaymentType" & _
                      ",SUM(D.PaymentAmt) AS PaymentAmt " & _
                      ",H.SalesNo,H.CustNo,H.PaymentNo,H.PaymentDate " & _
                      ",S.PaymentCode " & _
                      ",(SELECT DocNo FROM TransMoneyHeader WHERE DocNo IN (SELECT DISTINCT DocNo FROM TransMoneyDetail WHERE InvNo = D.InvNo)) AS TransferNo " & _
                      ",(SELECT DocDate FROM TransMoneyHeader WHERE DocNo IN (SELECT DISTINCT DocNo FROM TransMoneyDetail WHERE InvNo = D.InvNo)) AS TransferDate " & _
                      "FROM PaymentDetail D " & _
                      "INNER JOIN PaymentHeader H ON D.PaymentNo = H.PaymentNo AND D.PaymentType IN ('CA','CQ') AND H.PaymentStatus = 'P'"
            If iModifiedOnly Then cmdText &= " AND (H.Export = 0 Or H.Export IS NULL)"
            cmdText &= " INNER JOIN Sales S ON H.SalesNo = S.SalesNo"
            cmdText &= " GROUP BY D.CheqNo,D.CheqDate,D.BankCode,D.InvNo,D.PaymentType,H.SalesNo,H.CustNo,H.PaymentNo,H.PaymentDate ,S.PaymentCode " & _
                       "ORDER BY H.SalesNo,H.CustNo,D.CheqNo,D.CheqDate,D.BankCode,D.InvNo,D.PaymentType"
            Fill_DataSet(dsData, "PaymentHeader")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Header_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Same per-invoice sum as the transfer-money detail query, but with no transfer tables joined,
    ''' so invoices never transferred are included.
    ''' </summary>
    Friend Function Select_Detail_Export(ByRef dsData As DataSet, ByVal iInvNo As String, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT D.InvNo,SUM(D.PaymentAmt) AS InvoiceAmount " & _
                      ",H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc " & _
                      "FROM PaymentDetail D " & _
                      "INNER JOIN PaymentHeader H ON D.PaymentNo = H.PaymentNo AND H.PaymentStatus = 'P'"
            If iModifiedOnly Then cmdText &= " AND (H.Export = 0 Or H.Export IS NULL)"
            cmdText &= " GROUP BY D.InvNo,H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc " & _
                       "HAVING D.InvNo = " & CSQ(iInvNo) & " " & _
                       "ORDER BY H.SalesNo,H.CustNo,D.InvNo"
            Fill_DataSet(dsData, "PaymentDetail")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Detail_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Like Select_Header_Export, but it takes the transfer number and date from joins, so CA/CQ
    ''' lines of invoices on no transfer document are dropped. An invoice on several transfer
    ''' documents gives one row per document.
    ''' </summary>
    Friend Function Select_Header_ByTransferMoney_Export_OLD(ByRef dsData As DataSet, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT D.CheqNo,D.CheqDate,D.BankCode,D.InvNo,D.PaymentType" & _
                      ",SUM(D.PaymentAmt) AS PaymentAmt " & _
                      ",H.SalesNo,H.CustNo,H.PaymentNo,H.PaymentDate " & _
                      ",S.PaymentCode " & _
                      ",TH.DocNo AS TransferNo " & _
                      ",TH.DocDate AS TransferDate " & _
                      ",TD.NetAmt,TD.TransferAmt " & _
                      "FROM PaymentDetail D " & _
                      "INNER JOIN PaymentHeader H ON D.PaymentNo = H.PaymentNo AND D.PaymentType IN ('CA','CQ') AND H.PaymentStatus = 'P'"
            If iModifiedOnly Then cmdText &= " AND (H.Export = 0 Or H.Export IS NULL)"
            ' A bare JOIN is an inner join, so this behaves like the INNER JOINs in the other
            ' queries.
            cmdText &= " JOIN " & TransMoneyDetail_ByInvoice & " TD ON D.InvNo = TD.InvNo " & _
                       "INNER JOIN TransMoneyHeader TH ON TD.DocNo = TH.DocNo"
            If iModifiedOnly Then cmdText &= " AND (TH.Export = 0 Or TH.Export IS NULL)"
            cmdText &= " INNER JOIN Sales S ON H.SalesNo = S.SalesNo" & _
                       " GROUP BY D.CheqNo,D.CheqDate,D.BankCode,D.InvNo,D.PaymentType,H.SalesNo,H.CustNo,H.PaymentNo,H.PaymentDate ,S.PaymentCode ,TH.DocNo,TH.DocDate ,TD.NetAmt,TD.TransferAmt" & _
                       " ORDER BY TH.DocDate,H.SalesNo,H.CustNo,D.CheqNo,D.CheqDate,D.BankCode,D.InvNo,D.PaymentType"
            Fill_DataSet(dsData, "PaymentHeader")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Header_ByTransferMoney_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Same statement as the invoice-level Select_Detail_ByTransferMoney_Export above, kept under
    ''' this name as an overload.
    ''' </summary>
    Friend Function Select_Detail_ByTransferMoney_Export_OLD(ByRef dsData As DataSet, ByVal iInvNo As String, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT D.InvNo,SUM(D.PaymentAmt) AS InvoiceAmount " & _
                      ",H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc " & _
                      ",TD.NetAmt,TD.TransferAmt " & _
                      ",TH.DocNo,TH.DocDate " & _
                      "FROM PaymentDetail D " & _
                      "INNER JOIN PaymentHeader H ON D.PaymentNo = H.PaymentNo AND H.PaymentStatus = 'P'"
            If iModifiedOnly Then cmdText &= " AND (H.Export = 0 Or H.Export IS NULL)"
            cmdText &= " INNER JOIN " & TransMoneyDetail_ByInvoice & " TD ON D.InvNo = TD.InvNo " & _
                       "INNER JOIN TransMoneyHeader TH ON TD.DocNo = TH.DocNo"
            If iModifiedOnly Then cmdText &= " AND (TH.Export = 0 Or TH.Export IS NULL)"
            cmdText &= " GROUP BY D.InvNo,H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc ,TD.NetAmt,TD.TransferAmt ,TH.DocNo,TH.DocDate " & _
                       "HAVING D.InvNo = " & CSQ(iInvNo) & " " & _
                       "ORDER BY TH.DocDate,H.SalesNo,H.CustNo,D.InvNo"
            Fill_DataSet(dsData, "PaymentDetail")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Detail_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Unlike the _OLD header query, invoice and payment number are left out of the grouping. One
    ''' row therefore covers a cheque and type per salesman, customer, payment date and transfer
    ''' document, summed over all the invoices behind it. Only transfer documents with DocStatus 'N'
    ''' are used. The result tells whether the query ran, not whether rows were found.
    ''' </summary>
    Friend Function Select_Header_ByTransferMoney_Export(ByRef dsData As DataSet, ByVal iModifiedOnly As Boolean) As Boolean
        Try
            cmdText = " SELECT D.CheqNo,D.CheqDate,D.BankCode,D.PaymentType" & _
                      ",SUM(D.PaymentAmt) AS PaymentAmt " & _
                      ",H.SalesNo,H.CustNo,H.PaymentDate " & _
                      ",S.PaymentCode " & _
                      ",TH.DocNo AS TransferNo " & _
                      ",TH.DocDate AS TransferDate " & _
                      ",TH.NetTotal,TH.TransferTotal " & _
                      ",SUM(TD.NetAmt) AS NetAmt,SUM(TD.TransferAmt) AS TransferAmt " & _
                      "FROM PaymentDetail D " & _
                      "INNER JOIN PaymentHeader H ON D.PaymentNo = H.PaymentNo AND D.PaymentType IN ('CA','CQ') AND H.PaymentStatus = 'P'"
            If iModifiedOnly Then cmdText &= " AND (H.Export = 0 Or H.Export IS NULL)"
            cmdText &= " JOIN " & TransMoneyDetail_ByInvoice & " TD ON D.InvNo = TD.InvNo " & _
                       "INNER JOIN TransMoneyHeader TH ON TD.DocNo = TH.DocNo AND TH.DocStatus = 'N'"
            If iModifiedOnly Then cmdText &= " AND (TH.Export = 0 Or TH.Export IS NULL)"
            cmdText &= " INNER JOIN Sales S ON H.SalesNo = S.SalesNo" & _
                       " GROUP BY D.CheqNo,D.CheqDate,D.BankCode,D.PaymentType,H.SalesNo,H.CustNo,H.PaymentDate ,S.PaymentCode ,TH.DocNo,TH.DocDate,TH.NetTotal,TH.TransferTotal" & _
                       " ORDER BY TH.DocDate,H.SalesNo,H.CustNo,D.CheqNo,D.CheqDate,D.BankCode,D.PaymentType"
            Fill_DataSet(dsData, "PaymentHeader")
            Select_Header_ByTransferMoney_Export = True
        Catch ex As Exception
            Select_Header_ByTransferMoney_Export = False
            MessageBox.Show(ex.Message, "Select_Header_ByTransferMoney_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Select_Header_ByTransferMoney_Export
    End Function
    ''' <summary>
    ''' Restricted to one transfer document. No Export condition is placed on PaymentHeader, so
    ''' iModifiedOnly only filters the transfer header, and rows are also ordered by DocNo.
    ''' </summary>
    Friend Function Select_Header_ByTransferMoney_Export(ByRef dsData As DataSet, ByVal iDocNo As String, ByVal iModifiedOnly As Boolean) As Boolean
        Try
            cmdText = " SELECT D.CheqNo,D.CheqDate,D.BankCode,D.PaymentType" & _
                      ",SUM(D.PaymentAmt) AS PaymentAmt " & _
                      ",H.SalesNo,H.CustNo,H.PaymentDate " & _
                      ",S.PaymentCode " & _
                      ",TH.DocNo AS TransferNo " & _
                      ",TH.DocDate AS TransferDate " & _
                      ",TH.NetTotal,TH.TransferTotal " & _
                      ",SUM(TD.NetAmt) AS NetAmt,SUM(TD.TransferAmt) AS TransferAmt " & _
                      "FROM PaymentDetail D " & _
                      "INNER JOIN PaymentHeader H ON D.PaymentNo = H.PaymentNo AND D.PaymentType IN ('CA','CQ') AND H.PaymentStatus = 'P'"
            cmdText &= " JOIN " & TransMoneyDetail_ByInvoice & " TD ON D.InvNo = TD.InvNo " & _
                       "INNER JOIN TransMoneyHeader TH ON TD.DocNo = TH.DocNo AND TH.DocNo = " & CSQ(iDocNo) & " AND TH.DocStatus = 'N'"
            If iModifiedOnly Then cmdText &= " AND (TH.Export = 0 Or TH.Export IS NULL)"
            cmdText &= " INNER JOIN Sales S ON H.SalesNo = S.SalesNo" & _
                       " GROUP BY D.CheqNo,D.CheqDate,D.BankCode,D.PaymentType,H.SalesNo,H.CustNo,H.PaymentDate ,S.PaymentCode ,TH.DocNo,TH.DocDate,TH.NetTotal,TH.TransferTotal" & _
                       " ORDER BY TH.DocDate,TH.DocNo,H.SalesNo,H.CustNo,D.CheqNo,D.CheqDate,D.BankCode,D.PaymentType"
            Fill_DataSet(dsData, "PaymentHeader")
            Select_Header_ByTransferMoney_Export = True
        Catch ex As Exception
            Select_Header_ByTransferMoney_Export = False
            MessageBox.Show(ex.Message, "Select_Header_ByTransferMoney_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Select_Header_ByTransferMoney_Export
    End Function

    ''' <summary>
    ''' The HAVING conditions all name grouped columns, so they pick out the detail rows behind one
    ''' header row returned by Select_Header_ByTransferMoney_Export. The Boolean is set through the
    ''' function name: True once the fill ran, False after an error.
    ''' </summary>
    Friend Function Select_Detail_ByTransferMoney_Export_OLD(ByRef dsData As DataSet, ByVal xSalesNo As String, ByVal xCustNo As String, ByVal xTransferNo As String, ByVal xTransferDate As String, _
                                                       ByVal xPaymentDate As String, ByVal xPaymentType As String, ByVal iModifiedOnly As Boolean) As Boolean
        Try
            cmdText = " SELECT D.InvNo,SUM(D.PaymentAmt) AS InvoiceAmount " & _
                      ",H.PaymentNo,H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc " & _
                      ",TD.NetAmt,TD.TransferAmt " & _
                      ",TH.DocNo,TH.DocDate " & _
                      "FROM PaymentDetail D " & _
                      "INNER JOIN PaymentHeader H ON D.PaymentNo = H.PaymentNo AND H.PaymentStatus = 'P'"
            If iModifiedOnly Then cmdText &= " AND (H.Export = 0 Or H.Export IS NULL)"
            cmdText &= " INNER JOIN " & TransMoneyDetail_ByInvoice & " TD ON D.InvNo = TD.InvNo " & _
                       "INNER JOIN TransMoneyHeader TH ON TD.DocNo = TH.DocNo AND TH.DocStatus ='N'"
            If iModifiedOnly Then cmdText &= " AND (TH.Export = 0 Or TH.Export IS NULL)"
            cmdText &= " GROUP BY D.InvNo,H.PaymentNo,H.PaymentDate,H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc,D.PaymentType ,TD.NetAmt,TD.TransferAmt ,TH.DocNo,TH.DocDate " & _
                       "HAVING H.SalesNo = " & CSQ(xSalesNo) & " " & _
                        "AND H.CustNo = " & CSQ(xCustNo) & " " & _
                        "AND H.PaymentDate = " & CSQ(xPaymentDate) & " " & _
                        "AND TH.DocNo = " & CSQ(xTransferNo) & " " & _
                        "AND TH.DocDate = " & CSQ(xTransferDate) & " " & _
                        "AND D.PaymentType = " & CSQ(xPaymentType) & " " & _
                        "ORDER BY TH.DocDate,H.SalesNo,H.CustNo,H.PaymentNo,D.InvNo"
            Fill_DataSet(dsData, "PaymentDetail")
            Select_Detail_ByTransferMoney_Export_OLD = True
        Catch ex As Exception
            Select_Detail_ByTransferMoney_Export_OLD = False
            MessageBox.Show(ex.Message, "Select_Detail_ByTransferMoney_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Adds CheqNo to the grouping and ignores PaymentHeader's Export value. xReturn chooses the
    ''' sign of each invoice's summed amount: lines of 50 and -80 give -30, which appears only when
    ''' xReturn is True. A sum of exactly 0 is excluded either way.
    ''' </summary>
    Friend Function Select_Detail_ByTransferMoney_Export(ByRef dsData As DataSet, ByVal xSalesNo As String, ByVal xCustNo As String, ByVal xTransferNo As String, ByVal xTransferDate As String, _
                                                       ByVal xPaymentDate As String, ByVal xPaymentType As String, ByVal xReturn As Boolean, ByVal iModifiedOnly As Boolean) As Boolean
        Try
            cmdText = " SELECT D.CheqNo,D.InvNo,SUM(D.PaymentAmt) AS InvoiceAmount " & _
                      ",H.PaymentNo,H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc " & _
                      ",TD.NetAmt,TD.TransferAmt " & _
                      ",TH.DocNo,TH.DocDate " & _
                      "FROM PaymentDetail D " & _
                      "INNER JOIN PaymentHeader H ON D.PaymentNo = H.PaymentNo AND H.PaymentStatus = 'P'"
            cmdText &= " INNER JOIN " & TransMoneyDetail_ByInvoice & " TD ON D.InvNo = TD.InvNo " & _
                       "INNER JOIN TransMoneyHeader TH ON TD.DocNo = TH.DocNo AND TH.DocStatus ='N'"
            If iModifiedOnly Then cmdText &= " AND (TH.Export = 0 Or TH.Export IS NULL)"
            cmdText &= " GROUP BY D.CheqNo,D.InvNo,H.PaymentNo,H.PaymentDate,H.SalesNo,H.CustNo,H.TotalCash,H.TotalCheq,H.TotalDisc,D.PaymentType ,TD.NetAmt,TD.TransferAmt ,TH.DocNo,TH.DocDate " & _
                       "HAVING H.SalesNo = " & CSQ(xSalesNo) & " " & _
                        "AND H.CustNo = " & CSQ(xCustNo) & " " & _
                        "AND H.PaymentDate = " & CSQ(xPaymentDate) & " " & _
                        "AND TH.DocNo = " & CSQ(xTransferNo) & " " & _
                        "AND TH.DocDate = " & CSQ(xTransferDate) & " " & _
                        "AND D.PaymentType = " & CSQ(xPaymentType)
            If xReturn Then
                ' An aggregate condition belongs in HAVING, which is why it is appended straight
                ' after the HAVING list and before ORDER BY.
                cmdText &= " AND SUM(D.PaymentAmt) < 0"
            Else
                cmdText &= " AND SUM(D.PaymentAmt) > 0"
            End If
            cmdText &= " ORDER BY TH.DocDate,H.SalesNo,H.CustNo,H.PaymentNo,D.InvNo"
            Fill_DataSet(dsData, "PaymentDetail")
            Select_Detail_ByTransferMoney_Export = True
        Catch ex As Exception
            Select_Detail_ByTransferMoney_Export = False
            MessageBox.Show(ex.Message, "Select_Detail_ByTransferMoney_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Lists transfer documents with DocStatus 'N' that are still unexported, oldest date first and
    ''' then by number, into the table "TransferMoneyHeader".
    ''' </summary>
    Friend Function Select_TransferMoney(ByRef dsData As DataSet) As Boolean
        Try
            cmdText = " SELECT DocNo,DocDate,DocTime,TransferNo,TransferDate,NetTotal,TransferTotal,DocStatus,Export FROM TransMoneyHeader WHERE DocStatus = 'N' AND (Export = 0 OR Export IS NULL) ORDER BY DocDate,DocNo"
            Fill_DataSet(dsData, "TransferMoneyHeader")
            Select_TransferMoney = True
        Catch ex As Exception
            Select_TransferMoney = False
            MessageBox.Show(ex.Message, "Select_TransferMoney", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Counts the CA and CQ lines of one payment, not distinct types, so two CA lines count as 2.
    ''' Any error returns 0, which looks the same as a payment with no such lines.
    ''' </summary>
    Friend Function Get_CountPaymentType_Export(ByVal xPaymentNo As String) As Int16
        Dim xCount As Int16 = 0
        Try
            cmdText = " SELECT COUNT(PaymentType) FROM PaymentDetail WHERE PaymentType IN ('CA','CQ') AND PaymentNo = " & CSQ(xPaymentNo)
            xCount = Execute_Scalar_Integer()
        Catch ex As Exception
            xCount = 0
        End Try
        Return xCount
    End Function

End Class
