''' <summary>
''' Payments: PaymentHeader and PaymentDetail as a caller keeps them, Payment's export reads
''' and flags, the older Payment table and money transfers. Codes start with PMT-P.
''' </summary>
Public Class PaymentTests
    Public Sub New()
        Connect()
        ' The admin group is set so the export reads are not limited by branch. The branch test
        ' relies on this login and restores it when it finishes.
        mDeclaration.Login_Account.GroupID = "admin"
        mDeclaration.Login_Account.UserID = ""
        mDeclaration.Login_Account.EmpCode = ""
        ' Shown hands back the dialogs recorded so far and empties the record. Draining it here
        ' means each test's final Empty check sees only its own dialogs.
        Dialogs.Shown()
    End Sub

    Private Shared Sub Clean(ByVal ParamArray nos() As String)
        For Each no As String In nos
            ' Detail rows are deleted before their header, the reverse of the order in which they
            ' are added.
            Exec("DELETE FROM PaymentDetail WHERE PaymentNo = '" & no & "'")
            Exec("DELETE FROM PaymentHeader WHERE PaymentNo = '" & no & "'")
        Next
    End Sub

    ''' <summary>
    ''' Adds a header with 100 in cash through PaymentHeader, then sets its status directly in SQL.
    ''' The Add call never sets the status, so this second step is needed.
    ''' </summary>
    Private Shared Sub AddHeader(ByVal no As String, ByVal payDate As String, ByVal status As String, ByVal salesNo As String, ByVal custNo As String)
        Dim h As New PaymentHeader.PaymentHeaderType With {.PaymentNo = no, .PaymentDate = payDate, .SalesNo = salesNo, .CustNo = custNo, .TotalCash = 100}
        Assert.Equal(1S, New PaymentHeader().AddPaymentHeader(h))
        Exec("UPDATE PaymentHeader SET PaymentStatus = '" & status & "' WHERE PaymentNo = '" & no & "'")
    End Sub

    Private Shared Sub AddLine(ByVal no As String, ByVal invNo As String, ByVal payType As String, ByVal amt As Double, Optional ByVal cheqNo As String = "")
        ' Empty cheque date and bank code let cash and other non-cheque lines share this one
        ' helper.
        Dim d As New PaymentDetail.PaymentDetailType With {.PaymentNo = no, .InvNo = invNo, .PaymentType = payType, .PaymentAmt = amt, .CheqNo = cheqNo, .CheqDate = "", .BankCode = ""}
        Assert.Equal(1S, New PaymentDetail().AddPaymentDetail(d))
    End Sub

    Private Shared Function Rows(ByVal t As DataTable, ByVal filter As String, ByVal col As String) As String()
        ' Returns one column's values, sorted by that same column, from the rows that match the
        ' filter. An empty filter matches every row.
        Return t.Select(filter, col).Select(Function(r) CStr(r(col))).ToArray()
    End Function

    <Fact>
    Public Sub Payment_header_and_lines_are_added_edited_read_and_deleted()
        Clean("PMT-P1")
        Exec("DELETE FROM Customer WHERE CustNo = 'PMT-PC1'")
        ' The customer row supplies the CustName that the by-time read joins in.
        Exec("INSERT INTO Customer(CustNo, CustName) VALUES('PMT-PC1', 'Shop One')")
        Dim ph As New PaymentHeader, pd As New PaymentDetail
        Dim h As New PaymentHeader.PaymentHeaderType With {.PaymentNo = "PMT-P1", .PaymentDate = "2001/01/15", .SalesNo = "PMT-PS1", .CustNo = "PMT-PC1", .TotalCash = 100, .TotalCheq = 50.5}
        Assert.Equal(1S, ph.AddPaymentHeader(h))
        h.TotalCash = 120
        Assert.Equal(1S, ph.EditPaymentHeader(h))
        AddLine("PMT-P1", "PMT-PINV1", "CA", 120)
        Dim d As New PaymentDetail.PaymentDetailType With {.PaymentNo = "PMT-P1", .InvNo = "PMT-PINV1", .PaymentType = "CQ", .PaymentAmt = 40, .CheqNo = "CH1", .CheqDate = "2001/01/20", .BankCode = "BBL"}
        Assert.Equal(1S, pd.AddPaymentDetail(d))
        d.PaymentAmt = 50.5
        Assert.Equal(1S, pd.EditPaymentDetail(d))

        ' The stored values are the edited ones, 120 and 50.5, not the 100 the header was added
        ' with.
        Dim head As DataRow = ph.GetPaymentHeader("PMT-P1").Rows(0)
        Assert.Equal(120.0, CDbl(head("TotalCash")))
        Assert.Equal(50.5, CDbl(head("TotalCheq")))
        Dim lines As DataTable = pd.GetPaymentDetail("PMT-P1")
        ' The lines come back as CA then CQ, and the second line carries the edited 50.5 and its
        ' bank code.
        Assert.Equal({"CA", "CQ"}, Rows(lines, "", "PaymentType"))
        Assert.Equal(50.5, CDbl(lines.Rows(1)("PaymentAmt")))
        Assert.Equal("BBL", lines.Rows(1)("BankCode"))

        Dim byDoc As DataRow = ph.GetPaymentByTime(True, "2001/01/15", "2001/01/15").Select("PaymentNo = 'PMT-P1'")(0)
        Assert.Equal("Shop One", byDoc("CustName"))
        ' The display column turns the stored 2001/01/15 into day/month/year form.
        Assert.Equal("15/01/2001", byDoc("PaymentDateDisplay"))
        ' Read by the day it was written (Document_Modified) rather than by its payment date.
        Dim today As String = Date.Now.ToString("yyyy/MM/dd")
        ' With False, the range is matched against the day the row was written, which is today.
        ' With True, it is matched against the payment date, and no payment falls in 16 to 31
        ' January.
        Assert.Equal(1, ph.GetPaymentBySalesByTime(False, "PMT-PS1", today, today).Rows.Count)
        Assert.Equal(0, ph.GetPaymentBySalesByTime(True, "PMT-PS1", "2001/01/16", "2001/01/31").Rows.Count)

        ' Deleting by payment number removes both detail lines at once, then the one header.
        Assert.Equal(2S, pd.DeletePaymentDetail("PMT-P1"))
        Assert.Equal(1S, ph.DeletePaymentHeader("PMT-P1"))
        Assert.Equal(0, ph.GetPaymentHeader("PMT-P1").Rows.Count)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Export_express_reads_posted_payments_sums_lines_and_flags_once()
        Clean("PMT-P2", "PMT-P3")
        Exec("DELETE FROM Sales WHERE SalesNo = 'PMT-PS2'")
        ' The Sales row supplies VanNo and PaymentCode to the export header read.
        Exec("INSERT INTO Sales(SalesNo, VanNo, PaymentCode) VALUES('PMT-PS2', 'PMT-PV2', 'TT')")
        AddHeader("PMT-P2", "2001/02/01", "P", "PMT-PS2", "PMT-PC2")
        ' PMT-P3 has status N. It exists so the test can show the export read leaves it out.
        AddHeader("PMT-P3", "2001/02/01", "N", "PMT-PS2", "PMT-PC2")
        AddLine("PMT-P2", "PMT-PINV2", "CA", 100)
        AddLine("PMT-P2", "PMT-PINV2", "CQ", 50, "CH2")
        AddLine("PMT-P2", "PMT-PINV2", "CN", 20)
        AddLine("PMT-P2", "PMT-PINV3", "TR", 30)
        ' The CR line has an amount of 0. This shows that lines which are not positive drop out of
        ' the invoice read but still appear in the cheque read.
        AddLine("PMT-P2", "PMT-PINV3", "CR", 0)
        Dim p As New Payment

        Dim heads As DataTable = p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader")
        ' Only PMT-P2, with status P, is listed for this salesman. VanNo comes from the salesman's
        ' Sales row.
        Assert.Equal({"PMT-P2"}, Rows(heads, "SalesNo = 'PMT-PS2'", "PaymentNo"))
        Assert.Equal("PMT-PV2", heads.Select("PaymentNo = 'PMT-P2'")(0)("VanNo"))

        ' Every positive non-CN line counts as cash per invoice; CN keeps its own row.
        Dim inv As DataTable = p.Select_Detail_Invoice_Export_Express(New DataSet, "PMT-P2").Tables("PaymentDetail")
        ' Worked through: PMT-PINV2 gives CA 100 + CQ 50 = 150 plus a separate CN of 20.
        ' PMT-PINV3's TR of 30 becomes CA 30. The CR line of 0 is dropped.
        Assert.Equal({"PMT-PINV2|CA|150", "PMT-PINV2|CN|20", "PMT-PINV3|CA|30"},
                     inv.Select("", "InvNo, PaymentType").Select(Function(r) r("InvNo") & "|" & r("PaymentType") & "|" & CDbl(r("PaymentAmt"))).ToArray())
        Dim cheques As DataTable = p.Select_Detail_Cheque_Export_Express(New DataSet, "PMT-P2").Tables("PaymentDetail")
        ' The cheque read returns every line whose type is neither CA nor CN, including the zero
        ' CR line.
        Assert.Equal({"CQ", "CR", "TR"}, Rows(cheques, "", "PaymentType"))
        ' The total covers every line: 100 + 50 + 20 + 30 + 0 = 200.
        Assert.Equal(200.0, p.Get_TotalInvoice("PMT-P2"))
        Assert.Equal(2S, p.Get_CountPaymentType_Export("PMT-P2"))
        ' Two rows come back, the same as the two distinct invoices PMT-PINV2 and PMT-PINV3 on
        ' this payment.
        Assert.Equal(2, p.Select_Detail_Inv(New DataSet, "PMT-P2").Tables("PaymentDetailInv").Rows.Count)

        Assert.True(p.Export_Document("PMT-P2"))
        ' Exporting sets Export to 1 and stamps ExportedDate.
        Assert.Equal(1S, CShort(Scalar("SELECT Export FROM PaymentHeader WHERE PaymentNo = 'PMT-P2'")))
        Assert.IsType(Of DateTime)(Scalar("SELECT ExportedDate FROM PaymentHeader WHERE PaymentNo = 'PMT-P2'"))
        ' A second export leaves the first export date as it was.
        Exec("UPDATE PaymentHeader SET ExportedDate = '2001-02-02 08:00:00' WHERE PaymentNo = 'PMT-P2'")
        Assert.True(p.Export_Document("PMT-P2"))
        Assert.Equal(New DateTime(2001, 2, 2, 8, 0, 0), Scalar("SELECT ExportedDate FROM PaymentHeader WHERE PaymentNo = 'PMT-P2'"))
        ' With True, the exported PMT-P2 is no longer listed. With False, it is listed, while the
        ' N-status PMT-P3 is still left out.
        Assert.Empty(Rows(p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader"), "SalesNo = 'PMT-PS2'", "PaymentNo"))
        Assert.Equal(1, p.Select_Header_Export_Express(New DataSet, False).Tables("PaymentHeader").Select("SalesNo = 'PMT-PS2'").Length)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Export_flags_follow_date_status_and_list_and_keep_last_modified()
        Clean("PMT-P4", "PMT-P5", "PMT-P6", "PMT-P7")
        AddHeader("PMT-P4", "2001/03/01", "P", "PMT-PS4", "PMT-PC4")
        AddHeader("PMT-P5", "2001/03/01", "N", "PMT-PS4", "PMT-PC4")
        AddHeader("PMT-P6", "2001/03/02", "P", "PMT-PS4", "PMT-PC4")
        AddHeader("PMT-P7", "2001/03/02", "P", "PMT-PS4", "PMT-PC4")
        ' All four headers get a NULL flag and a fixed last_modified. This lets the last check
        ' detect any change to last_modified made by the flag calls.
        Exec("UPDATE PaymentHeader SET Export = NULL, last_modified = '2001-03-05 10:00:00' WHERE SalesNo = 'PMT-PS4'")
        Dim ph As New PaymentHeader, p As New Payment

        ' A NULL flag counts as not exported.
        Assert.Equal({"PMT-P4"}, Rows(ph.GetPaymentHeaderByDate("2001/03/01", "2001/03/01", "P", True).Tables("PaymentHeader"), "", "PaymentNo"))
        ' The date-range flag ignores status.
        Assert.Equal(2S, ph.UpdateExportFlag("2001/03/01", "2001/03/01", 1))
        ' After flagging, the True read is empty. The False read lists PMT-P4, while PMT-P5 stays
        ' out because of its N status even though it was flagged.
        Assert.Empty(Rows(ph.GetPaymentHeaderByDate("2001/03/01", "2001/03/01", "P", True).Tables("PaymentHeader"), "", "PaymentNo"))
        Assert.Equal({"PMT-P4"}, Rows(ph.GetPaymentHeaderByDate("2001/03/01", "2001/03/01", "P", False).Tables("PaymentHeader"), "", "PaymentNo"))

        ' Only still-unexported headers in the list change; a malformed list changes nothing.
        Exec("UPDATE PaymentHeader SET Export = 2, last_modified = last_modified WHERE PaymentNo = 'PMT-P7'")
        ' A list ending in a stray comma fails. The call returns False and shows exactly one
        ' dialog, named after the method.
        Assert.False(p.Update_ExportFlag_by_string("'PMT-P6',", 1))
        Assert.Equal({"Update_ExportFlag_by_string"}, Dialogs.Shown())
        ' A list with an N-prefixed literal is accepted. PMT-P6 goes from unexported to 1, while
        ' PMT-P7, already at 2, keeps its 2.
        Assert.True(p.Update_ExportFlag_by_string("'PMT-P6', N'PMT-P7'", 1))
        ' P4 and P5 are 1 from the date-range flag, P6 is 1 from the list, and P7 keeps its 2.
        Assert.Equal({"PMT-P4|1", "PMT-P5|1", "PMT-P6|1", "PMT-P7|2"},
                     Query("SELECT PaymentNo, Export FROM PaymentHeader WHERE SalesNo = 'PMT-PS4' ORDER BY PaymentNo").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).ToArray())
        ' PMT-P6 is reset to 0 so the by-date flag has an unexported row to change on 2001/03/02.
        Exec("UPDATE PaymentHeader SET Export = 0, last_modified = last_modified WHERE PaymentNo = 'PMT-P6'")
        Assert.True(p.Update_ExportFlag_ByDate("2001/03/02", 1))
        ' Flagging PMT-P7 by number still returns True, yet its value stays at 2, because only
        ' unexported rows change.
        Assert.True(p.Update_ExportFlag("PMT-P7", 1))
        Assert.Equal(2S, CShort(Scalar("SELECT Export FROM PaymentHeader WHERE PaymentNo = 'PMT-P7'")))
        Assert.Equal(1S, CShort(Scalar("SELECT Export FROM PaymentHeader WHERE PaymentNo = 'PMT-P6'")))

        ' Flagging never moves last_modified, which the by-time reads filter on.
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM PaymentHeader WHERE SalesNo = 'PMT-PS4' AND last_modified <> '2001-03-05 10:00:00'")))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Payment_table_customer_change_reads_and_export_flag()
        Exec("DELETE FROM Payment WHERE SalesNo = 'PMT-PS8'")
        Exec("DELETE FROM Customer WHERE CustNo IN ('PMT-PC8', 'PMT-PC9')")
        ' PMT-PC8 is a one-time customer. Its name and OneTime flag appear in the by-time rows.
        Exec("INSERT INTO Customer(CustNo, CustName, OneTime) VALUES('PMT-PC8', 'Old', 1), ('PMT-PC9', 'New', 0)")
        ' PI1 and PI2, with Export NULL and 0, were written on 04-03. PI3, already exported, was
        ' written on 04-04.
        Exec("INSERT INTO Payment(SalesNo, CustNo, InvNumber, PayDate, PayType, PayAmt, Export, last_modified) VALUES" &
             "('PMT-PS8', 'PMT-PC8', 'PMT-PI1', '2001/04/01', 'CA', 10, NULL, '2001-04-03 09:00:00')," &
             "('PMT-PS8', 'PMT-PC8', 'PMT-PI2', '2001/04/02', 'CA', 20, 0, '2001-04-03 09:00:00')," &
             "('PMT-PS8', 'PMT-PC8', 'PMT-PI3', '2001/04/02', 'CQ', 30, 1, '2001-04-04 09:00:00')")
        Dim p As New Payment

        ' The 04-03 window holds PI1 and PI2. Each row joins in CustName and OneTime from
        ' Customer.
        Dim byTime As DataTable = p.GetPaymentBySalesByTime("PMT-PS8", "2001-04-03", "2001-04-03").Tables("Payment")
        Assert.Equal({"Old|1|PMT-PI1", "Old|1|PMT-PI2"}, byTime.Select("", "InvNumber").Select(Function(r) r("CustName") & "|" & r("OneTime") & "|" & r("InvNumber")).ToArray())
        Assert.Equal(3, p.GetPaymentByTime("2001-04-03", "2001-04-04").Tables("Payment").Select("SalesNo = 'PMT-PS8'").Length)

        ' Changing the customer is a modification: the row moves to today's by-time read.
        Assert.Equal(1S, p.EditCustNoOfPayment("PMT-PI1", "PMT-PC8", "PMT-PC9"))
        ' Repeating the change finds no PI1 row still under PMT-PC8, so it returns 0.
        Assert.Equal(0S, p.EditCustNoOfPayment("PMT-PI1", "PMT-PC8", "PMT-PC9"))
        Dim today As String = Date.Now.ToString("yyyy-MM-dd")
        Assert.Equal({"New|PMT-PI1"}, p.GetPaymentBySalesByTime("PMT-PS8", today, today).Tables("Payment").Rows.Cast(Of DataRow).Select(Function(r) r("CustName") & "|" & r("InvNumber")).ToArray())
        ' The unexported read lists PI1 and PI2 only. NULL and 0 both count as not exported, and
        ' PI3 is 1.
        Assert.Equal({"PMT-PI1", "PMT-PI2"}, Rows(p.GetPaymentByDate("2001/04/01", "2001/04/02", True).Tables("Payment"), "SalesNo = 'PMT-PS8'", "InvNumber"))
        ' PI2 and PI3 share 2001/04/02, which is listed once next to 2001/04/01.
        Assert.Equal({"2001/04/01", "2001/04/02"}, Rows(p.GetPayDateBySalesRange("PMT-PS8", "PMT-PS8").Tables("PayDate"), "", "PayDate"))

        ' The export flag is no modification: the by-time reads keep their rows.
        p.UpdateExportFlag("2001/04/01", "2001/04/02", 1)
        ' All three rows now hold 1, including PI3, which already had it.
        Assert.Equal(3L, CLng(Scalar("SELECT COUNT(*) FROM Payment WHERE SalesNo = 'PMT-PS8' AND Export = 1")))
        Assert.Empty(p.GetPaymentByDate("2001/04/01", "2001/04/02", True).Tables("Payment").Select("SalesNo = 'PMT-PS8'"))
        ' The 03 to 04 window now counts 2 rather than 3, because the customer change moved PI1's
        ' last_modified to today.
        Assert.Equal(2, p.GetPaymentByTime("2001-04-03", "2001-04-04").Tables("Payment").Select("SalesNo = 'PMT-PS8'").Length)
        Assert.Single(p.GetPaymentBySalesByTime("PMT-PS8", today, today).Tables("Payment").Rows)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Money_transfers_join_payments_and_are_flagged_once()
        Clean("PMT-P10")
        Exec("DELETE FROM TransMoneyDetail WHERE DocNo = 'PMT-PT1'")
        Exec("DELETE FROM TransMoneyHeader WHERE DocNo = 'PMT-PT1'")
        Exec("DELETE FROM Sales WHERE SalesNo = 'PMT-PS10'")
        Exec("DELETE FROM ARHeader WHERE DocNo = 'PMT-PINV10'")
        ' The salesman's PaymentCode, BT, is what the transfer header read returns as PaymentCode.
        Exec("INSERT INTO Sales(SalesNo, VanNo, PaymentCode) VALUES('PMT-PS10', 'PMT-PV10', 'BT')")
        ' The ARHeader row supplies the DocCode that Get_Invoice_DocCode returns.
        Exec("INSERT INTO ARHeader(DocNo, TransacType, DocCode) VALUES('PMT-PINV10', 'IN', 'INV')")
        AddHeader("PMT-P10", "2001/05/01", "P", "PMT-PS10", "PMT-PC10")
        AddLine("PMT-P10", "PMT-PINV10", "CA", 70)
        AddLine("PMT-P10", "PMT-PINV10", "CN", 5)
        Exec("INSERT INTO TransMoneyHeader(DocNo, DocDate, TransferNo, NetTotal, TransferTotal, DocStatus) VALUES('PMT-PT1', '2001/05/02', 'TR-1', 70, 70, 'N')")
        ' The invoice stands on two transfer lines; each payment line still counts once.
        Exec("INSERT INTO TransMoneyDetail(DocNo, Seq, InvNo, NetAmt, TransferAmt) VALUES('PMT-PT1', 1, 'PMT-PINV10', 40, 40), ('PMT-PT1', 2, 'PMT-PINV10', 30, 30)")
        Dim p As New Payment, ds As New DataSet

        Assert.Equal("PMT-PINV10", p.Get_InvNo("PMT-P10"))
        ' The invoice number is passed with a trailing space and still finds INV.
        Assert.Equal("INV", p.Get_Invoice_DocCode("PMT-PINV10 "))
        Assert.True(p.Select_TransferMoney(ds))
        Assert.Single(ds.Tables("TransferMoneyHeader").Select("DocNo = 'PMT-PT1'"))
        ' The header row is matched by the transfer's DocNo, which appears as TransferNo.
        Assert.True(p.Select_Header_ByTransferMoney_Export(ds, "PMT-PT1", True))
        Dim head As DataRow = ds.Tables("PaymentHeader").Select("TransferNo = 'PMT-PT1'").Single()
        Assert.Equal("BT", head("PaymentCode"))
        ' Both amounts are 70. The transfer lines give 40 + 30, which equals the single CA line,
        ' so the payment is not counted once per transfer line.
        Assert.Equal({70.0, 70.0}, {CDbl(head("PaymentAmt")), CDbl(head("NetAmt"))})
        Dim lines As New DataSet
        ' With the seventh argument False, the detail holds one row, the CA line, with an
        ' InvoiceAmount of 70.
        Assert.True(p.Select_Detail_ByTransferMoney_Export(lines, "PMT-PS10", "PMT-PC10", "PMT-PT1", "2001/05/02", "2001/05/01", "CA", False, True))
        Assert.Equal(70.0, CDbl(lines.Tables("PaymentDetail").Rows.Cast(Of DataRow).Single()("InvoiceAmount")))
        Dim returns As New DataSet
        ' With that argument True, the read still succeeds but returns no rows for this payment.
        Assert.True(p.Select_Detail_ByTransferMoney_Export(returns, "PMT-PS10", "PMT-PC10", "PMT-PT1", "2001/05/02", "2001/05/01", "CA", True, True))
        Assert.Equal(0, returns.Tables("PaymentDetail").Rows.Count)

        ' Flagging the transfer stamps ExportedDate, and Select_TransferMoney then leaves the
        ' document out.
        Assert.True(p.Update_ExportFlag_TransferMoney("PMT-PT1", 1))
        Assert.IsType(Of DateTime)(Scalar("SELECT ExportedDate FROM TransMoneyHeader WHERE DocNo = 'PMT-PT1'"))
        Dim after As New DataSet
        Assert.True(p.Select_TransferMoney(after))
        Assert.Empty(after.Tables("TransferMoneyHeader").Select("DocNo = 'PMT-PT1'"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Export_reads_keep_a_non_admin_user_to_the_branches_of_his_employee_code()
        Clean("PMT-P11", "PMT-P12")
        Exec("DELETE FROM Sales WHERE SalesNo = 'PMT-PS11'")
        Exec("INSERT INTO Sales(SalesNo, VanNo) VALUES('PMT-PS11', 'PMT-PV11')")
        Exec("DELETE FROM EmpOfBranch WHERE EmpCode = 'PMT-PE1'")
        Exec("INSERT INTO EmpOfBranch(EmpCode, BranchCode) VALUES('PMT-PE1', 'PMT-PB1')")
        AddHeader("PMT-P11", "2001/06/01", "P", "PMT-PS11", "PMT-PC11")
        AddHeader("PMT-P12", "2001/06/01", "P", "PMT-PS11", "PMT-PC11")
        ' PMT-P11 goes to branch PMT-PB1, which is linked to employee PMT-PE1 in EmpOfBranch.
        ' PMT-P12 goes to PMT-PB2, which is not linked to that employee.
        Exec("UPDATE PaymentHeader SET BranchCode = CASE PaymentNo WHEN 'PMT-P11' THEN 'PMT-PB1' ELSE 'PMT-PB2' END WHERE SalesNo = 'PMT-PS11'")
        Dim p As New Payment
        ' The Finally puts back the admin login, so a failed assertion cannot leave a
        ' branch-limited user for later tests.
        Try
            mDeclaration.Login_Account.GroupID = "Sales"
            mDeclaration.Login_Account.UserID = "PMT-PU1"
            mDeclaration.Login_Account.EmpCode = "PMT-PE1"
            ' A Sales-group user whose EmpCode is PMT-PE1 sees only PMT-P11, from its linked
            ' branch.
            Assert.Equal({"PMT-P11"}, Rows(p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader"), "SalesNo = 'PMT-PS11'", "PaymentNo"))
            ' Without an employee code the user ID is looked up as one.
            mDeclaration.Login_Account.UserID = "PMT-PE1"
            mDeclaration.Login_Account.EmpCode = ""
            Assert.Equal({"PMT-P11"}, Rows(p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader"), "SalesNo = 'PMT-PS11'", "PaymentNo"))
            ' An Administrator group, even padded with spaces, sees both branches.
            mDeclaration.Login_Account.GroupID = " Administrator "
            Assert.Equal({"PMT-P11", "PMT-P12"}, Rows(p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader"), "SalesNo = 'PMT-PS11'", "PaymentNo"))
        Finally
            mDeclaration.Login_Account.GroupID = "admin"
            mDeclaration.Login_Account.UserID = ""
        End Try
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
