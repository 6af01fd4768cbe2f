''' <summary>
''' L22 Payments: PaymentHeader and PaymentDetail as a caller keeps them, Payment's export reads
''' and flags, the older Payment table and money transfers. Codes start with I6A-P.
''' </summary>
Public Class PaymentTests
    Public Sub New()
        Connect()
        mDeclaration.Login_Account.GroupID = "admin"
        mDeclaration.Login_Account.UserID = ""
        mDeclaration.Login_Account.EmpCode = ""
        Dialogs.Shown()
    End Sub

    Private Shared Sub Clean(ByVal ParamArray nos() As String)
        For Each no As String In nos
            Exec("DELETE FROM PaymentDetail WHERE PaymentNo = '" & no & "'")
            Exec("DELETE FROM PaymentHeader WHERE PaymentNo = '" & no & "'")
        Next
    End Sub

    Private Shared Sub AddHeader(ByVal no As String, ByVal payDate As String, ByVal status As String, ByVal salesNo As String, ByVal custNo As String)
        Dim h As New PaymentHeader.PaymentHeaderType With {.PaymentNo = no, .PaymentDate = payDate, .SalesNo = salesNo, .CustNo = custNo, .TotalCash = 100}
        Assert.Equal(1S, New PaymentHeader().AddPaymentHeader(h))
        Exec("UPDATE PaymentHeader SET PaymentStatus = '" & status & "' WHERE PaymentNo = '" & no & "'")
    End Sub

    Private Shared Sub AddLine(ByVal no As String, ByVal invNo As String, ByVal payType As String, ByVal amt As Double, Optional ByVal cheqNo As String = "")
        Dim d As New PaymentDetail.PaymentDetailType With {.PaymentNo = no, .InvNo = invNo, .PaymentType = payType, .PaymentAmt = amt, .CheqNo = cheqNo, .CheqDate = "", .BankCode = ""}
        Assert.Equal(1S, New PaymentDetail().AddPaymentDetail(d))
    End Sub

    Private Shared Function Rows(ByVal t As DataTable, ByVal filter As String, ByVal col As String) As String()
        Return t.Select(filter, col).Select(Function(r) CStr(r(col))).ToArray()
    End Function

    <Fact>
    Public Sub Payment_header_and_lines_are_added_edited_read_and_deleted()
        Clean("I6A-P1")
        Exec("DELETE FROM Customer WHERE CustNo = 'I6A-PC1'")
        Exec("INSERT INTO Customer(CustNo, CustName) VALUES('I6A-PC1', 'Shop One')")
        Dim ph As New PaymentHeader, pd As New PaymentDetail
        Dim h As New PaymentHeader.PaymentHeaderType With {.PaymentNo = "I6A-P1", .PaymentDate = "2001/01/15", .SalesNo = "I6A-PS1", .CustNo = "I6A-PC1", .TotalCash = 100, .TotalCheq = 50.5}
        Assert.Equal(1S, ph.AddPaymentHeader(h))
        h.TotalCash = 120
        Assert.Equal(1S, ph.EditPaymentHeader(h))
        AddLine("I6A-P1", "I6A-PINV1", "CA", 120)
        Dim d As New PaymentDetail.PaymentDetailType With {.PaymentNo = "I6A-P1", .InvNo = "I6A-PINV1", .PaymentType = "CQ", .PaymentAmt = 40, .CheqNo = "CH1", .CheqDate = "2001/01/20", .BankCode = "BBL"}
        Assert.Equal(1S, pd.AddPaymentDetail(d))
        d.PaymentAmt = 50.5
        Assert.Equal(1S, pd.EditPaymentDetail(d))

        Dim head As DataRow = ph.GetPaymentHeader("I6A-P1").Rows(0)
        Assert.Equal(120.0, CDbl(head("TotalCash")))
        Assert.Equal(50.5, CDbl(head("TotalCheq")))
        Dim lines As DataTable = pd.GetPaymentDetail("I6A-P1")
        Assert.Equal({"CA", "CQ"}, Rows(lines, "", "PaymentType"))
        Assert.Equal(50.5, CDbl(lines.Rows(1)("PaymentAmt")))
        Assert.Equal("BBL", lines.Rows(1)("BankCode"))

        Dim byDoc As DataRow = ph.GetPaymentByTime(True, "2001/01/15", "2001/01/15").Select("PaymentNo = 'I6A-P1'")(0)
        Assert.Equal("Shop One", byDoc("CustName"))
        Assert.Equal("15/01/2001", byDoc("PaymentDateDisplay"))
        ' Read by the day it was written (Document_Modified) rather than by its payment date.
        Dim today As String = Date.Now.ToString("yyyy/MM/dd")
        Assert.Equal(1, ph.GetPaymentBySalesByTime(False, "I6A-PS1", today, today).Rows.Count)
        Assert.Equal(0, ph.GetPaymentBySalesByTime(True, "I6A-PS1", "2001/01/16", "2001/01/31").Rows.Count)

        Assert.Equal(2S, pd.DeletePaymentDetail("I6A-P1"))
        Assert.Equal(1S, ph.DeletePaymentHeader("I6A-P1"))
        Assert.Equal(0, ph.GetPaymentHeader("I6A-P1").Rows.Count)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Export_express_reads_posted_payments_sums_lines_and_flags_once()
        Clean("I6A-P2", "I6A-P3")
        Exec("DELETE FROM Sales WHERE SalesNo = 'I6A-PS2'")
        Exec("INSERT INTO Sales(SalesNo, VanNo, PaymentCode) VALUES('I6A-PS2', 'I6A-PV2', 'TT')")
        AddHeader("I6A-P2", "2001/02/01", "P", "I6A-PS2", "I6A-PC2")
        AddHeader("I6A-P3", "2001/02/01", "N", "I6A-PS2", "I6A-PC2")
        AddLine("I6A-P2", "I6A-PINV2", "CA", 100)
        AddLine("I6A-P2", "I6A-PINV2", "CQ", 50, "CH2")
        AddLine("I6A-P2", "I6A-PINV2", "CN", 20)
        AddLine("I6A-P2", "I6A-PINV3", "TR", 30)
        AddLine("I6A-P2", "I6A-PINV3", "CR", 0)
        Dim p As New Payment

        Dim heads As DataTable = p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader")
        Assert.Equal({"I6A-P2"}, Rows(heads, "SalesNo = 'I6A-PS2'", "PaymentNo"))
        Assert.Equal("I6A-PV2", heads.Select("PaymentNo = 'I6A-P2'")(0)("VanNo"))

        ' Every positive non-CN line counts as cash per invoice; CN keeps its own row.
        Dim inv As DataTable = p.Select_Detail_Invoice_Export_Express(New DataSet, "I6A-P2").Tables("PaymentDetail")
        Assert.Equal({"I6A-PINV2|CA|150", "I6A-PINV2|CN|20", "I6A-PINV3|CA|30"},
                     inv.Select("", "InvNo, PaymentType").Select(Function(r) r("InvNo") & "|" & r("PaymentType") & "|" & CDbl(r("PaymentAmt"))).ToArray())
        Dim cheques As DataTable = p.Select_Detail_Cheque_Export_Express(New DataSet, "I6A-P2").Tables("PaymentDetail")
        Assert.Equal({"CQ", "CR", "TR"}, Rows(cheques, "", "PaymentType"))
        Assert.Equal(200.0, p.Get_TotalInvoice("I6A-P2"))
        Assert.Equal(2S, p.Get_CountPaymentType_Export("I6A-P2"))
        Assert.Equal(2, p.Select_Detail_Inv(New DataSet, "I6A-P2").Tables("PaymentDetailInv").Rows.Count)

        Assert.True(p.Export_Document("I6A-P2"))
        Assert.Equal(1S, CShort(Scalar("SELECT Export FROM PaymentHeader WHERE PaymentNo = 'I6A-P2'")))
        Assert.IsType(Of DateTime)(Scalar("SELECT ExportedDate FROM PaymentHeader WHERE PaymentNo = 'I6A-P2'"))
        ' A second export leaves the first export date as it was.
        Exec("UPDATE PaymentHeader SET ExportedDate = '2001-02-02 08:00:00' WHERE PaymentNo = 'I6A-P2'")
        Assert.True(p.Export_Document("I6A-P2"))
        Assert.Equal(New DateTime(2001, 2, 2, 8, 0, 0), Scalar("SELECT ExportedDate FROM PaymentHeader WHERE PaymentNo = 'I6A-P2'"))
        Assert.Empty(Rows(p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader"), "SalesNo = 'I6A-PS2'", "PaymentNo"))
        Assert.Equal(1, p.Select_Header_Export_Express(New DataSet, False).Tables("PaymentHeader").Select("SalesNo = 'I6A-PS2'").Length)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Export_flags_follow_date_status_and_list_and_keep_last_modified()
        Clean("I6A-P4", "I6A-P5", "I6A-P6", "I6A-P7")
        AddHeader("I6A-P4", "2001/03/01", "P", "I6A-PS4", "I6A-PC4")
        AddHeader("I6A-P5", "2001/03/01", "N", "I6A-PS4", "I6A-PC4")
        AddHeader("I6A-P6", "2001/03/02", "P", "I6A-PS4", "I6A-PC4")
        AddHeader("I6A-P7", "2001/03/02", "P", "I6A-PS4", "I6A-PC4")
        Exec("UPDATE PaymentHeader SET Export = NULL, last_modified = '2001-03-05 10:00:00' WHERE SalesNo = 'I6A-PS4'")
        Dim ph As New PaymentHeader, p As New Payment

        ' A NULL flag counts as not exported.
        Assert.Equal({"I6A-P4"}, Rows(ph.GetPaymentHeaderByDate("2001/03/01", "2001/03/01", "P", True).Tables("PaymentHeader"), "", "PaymentNo"))
        ' The date-range flag ignores status.
        Assert.Equal(2S, ph.UpdateExportFlag("2001/03/01", "2001/03/01", 1))
        Assert.Empty(Rows(ph.GetPaymentHeaderByDate("2001/03/01", "2001/03/01", "P", True).Tables("PaymentHeader"), "", "PaymentNo"))
        Assert.Equal({"I6A-P4"}, Rows(ph.GetPaymentHeaderByDate("2001/03/01", "2001/03/01", "P", False).Tables("PaymentHeader"), "", "PaymentNo"))

        ' Only still-unexported headers in the list change; a malformed list changes nothing.
        Exec("UPDATE PaymentHeader SET Export = 2, last_modified = last_modified WHERE PaymentNo = 'I6A-P7'")
        Assert.False(p.Update_ExportFlag_by_string("'I6A-P6',", 1))
        Assert.Equal({"Update_ExportFlag_by_string"}, Dialogs.Shown())
        Assert.True(p.Update_ExportFlag_by_string("'I6A-P6', N'I6A-P7'", 1))
        Assert.Equal({"I6A-P4|1", "I6A-P5|1", "I6A-P6|1", "I6A-P7|2"},
                     Query("SELECT PaymentNo, Export FROM PaymentHeader WHERE SalesNo = 'I6A-PS4' ORDER BY PaymentNo").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).ToArray())
        Exec("UPDATE PaymentHeader SET Export = 0, last_modified = last_modified WHERE PaymentNo = 'I6A-P6'")
        Assert.True(p.Update_ExportFlag_ByDate("2001/03/02", 1))
        Assert.True(p.Update_ExportFlag("I6A-P7", 1))
        Assert.Equal(2S, CShort(Scalar("SELECT Export FROM PaymentHeader WHERE PaymentNo = 'I6A-P7'")))
        Assert.Equal(1S, CShort(Scalar("SELECT Export FROM PaymentHeader WHERE PaymentNo = 'I6A-P6'")))

        ' Flagging never moves last_modified, which the by-time reads filter on.
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM PaymentHeader WHERE SalesNo = 'I6A-PS4' AND last_modified <> '2001-03-05 10:00:00'")))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Payment_table_customer_change_reads_and_export_flag()
        Exec("DELETE FROM Payment WHERE SalesNo = 'I6A-PS8'")
        Exec("DELETE FROM Customer WHERE CustNo IN ('I6A-PC8', 'I6A-PC9')")
        Exec("INSERT INTO Customer(CustNo, CustName, OneTime) VALUES('I6A-PC8', 'Old', 1), ('I6A-PC9', 'New', 0)")
        Exec("INSERT INTO Payment(SalesNo, CustNo, InvNumber, PayDate, PayType, PayAmt, Export, last_modified) VALUES" &
             "('I6A-PS8', 'I6A-PC8', 'I6A-PI1', '2001/04/01', 'CA', 10, NULL, '2001-04-03 09:00:00')," &
             "('I6A-PS8', 'I6A-PC8', 'I6A-PI2', '2001/04/02', 'CA', 20, 0, '2001-04-03 09:00:00')," &
             "('I6A-PS8', 'I6A-PC8', 'I6A-PI3', '2001/04/02', 'CQ', 30, 1, '2001-04-04 09:00:00')")
        Dim p As New Payment

        Dim byTime As DataTable = p.GetPaymentBySalesByTime("I6A-PS8", "2001-04-03", "2001-04-03").Tables("Payment")
        Assert.Equal({"Old|1|I6A-PI1", "Old|1|I6A-PI2"}, byTime.Select("", "InvNumber").Select(Function(r) r("CustName") & "|" & r("OneTime") & "|" & r("InvNumber")).ToArray())
        Assert.Equal(3, p.GetPaymentByTime("2001-04-03", "2001-04-04").Tables("Payment").Select("SalesNo = 'I6A-PS8'").Length)

        ' Changing the customer is a modification: the row moves to today's by-time read.
        Assert.Equal(1S, p.EditCustNoOfPayment("I6A-PI1", "I6A-PC8", "I6A-PC9"))
        Assert.Equal(0S, p.EditCustNoOfPayment("I6A-PI1", "I6A-PC8", "I6A-PC9"))
        Dim today As String = Date.Now.ToString("yyyy-MM-dd")
        Assert.Equal({"New|I6A-PI1"}, p.GetPaymentBySalesByTime("I6A-PS8", today, today).Tables("Payment").Rows.Cast(Of DataRow).Select(Function(r) r("CustName") & "|" & r("InvNumber")).ToArray())
        Assert.Equal({"I6A-PI1", "I6A-PI2"}, Rows(p.GetPaymentByDate("2001/04/01", "2001/04/02", True).Tables("Payment"), "SalesNo = 'I6A-PS8'", "InvNumber"))
        Assert.Equal({"2001/04/01", "2001/04/02"}, Rows(p.GetPayDateBySalesRange("I6A-PS8", "I6A-PS8").Tables("PayDate"), "", "PayDate"))

        ' The export flag is no modification: the by-time reads keep their rows.
        p.UpdateExportFlag("2001/04/01", "2001/04/02", 1)
        Assert.Equal(3L, CLng(Scalar("SELECT COUNT(*) FROM Payment WHERE SalesNo = 'I6A-PS8' AND Export = 1")))
        Assert.Empty(p.GetPaymentByDate("2001/04/01", "2001/04/02", True).Tables("Payment").Select("SalesNo = 'I6A-PS8'"))
        Assert.Equal(2, p.GetPaymentByTime("2001-04-03", "2001-04-04").Tables("Payment").Select("SalesNo = 'I6A-PS8'").Length)
        Assert.Single(p.GetPaymentBySalesByTime("I6A-PS8", today, today).Tables("Payment").Rows)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Money_transfers_join_payments_and_are_flagged_once()
        Clean("I6A-P10")
        Exec("DELETE FROM TransMoneyDetail WHERE DocNo = 'I6A-PT1'")
        Exec("DELETE FROM TransMoneyHeader WHERE DocNo = 'I6A-PT1'")
        Exec("DELETE FROM Sales WHERE SalesNo = 'I6A-PS10'")
        Exec("DELETE FROM ARHeader WHERE DocNo = 'I6A-PINV10'")
        Exec("INSERT INTO Sales(SalesNo, VanNo, PaymentCode) VALUES('I6A-PS10', 'I6A-PV10', 'BT')")
        Exec("INSERT INTO ARHeader(DocNo, TransacType, DocCode) VALUES('I6A-PINV10', 'IN', 'INV')")
        AddHeader("I6A-P10", "2001/05/01", "P", "I6A-PS10", "I6A-PC10")
        AddLine("I6A-P10", "I6A-PINV10", "CA", 70)
        AddLine("I6A-P10", "I6A-PINV10", "CN", 5)
        Exec("INSERT INTO TransMoneyHeader(DocNo, DocDate, TransferNo, NetTotal, TransferTotal, DocStatus) VALUES('I6A-PT1', '2001/05/02', 'TR-1', 70, 70, 'N')")
        Exec("INSERT INTO TransMoneyDetail(DocNo, Seq, InvNo, NetAmt, TransferAmt) VALUES('I6A-PT1', 1, 'I6A-PINV10', 70, 70)")
        Dim p As New Payment, ds As New DataSet

        Assert.Equal("I6A-PINV10", p.Get_InvNo("I6A-P10"))
        Assert.Equal("INV", p.Get_Invoice_DocCode("I6A-PINV10 "))
        Assert.True(p.Select_TransferMoney(ds))
        Assert.Single(ds.Tables("TransferMoneyHeader").Select("DocNo = 'I6A-PT1'"))
        Assert.True(p.Select_Header_ByTransferMoney_Export(ds, "I6A-PT1", True))
        Dim head As DataRow = ds.Tables("PaymentHeader").Select("TransferNo = 'I6A-PT1'").Single()
        Assert.Equal("BT", head("PaymentCode"))
        Assert.Equal(70.0, CDbl(head("PaymentAmt")))
        Dim lines As New DataSet
        Assert.True(p.Select_Detail_ByTransferMoney_Export(lines, "I6A-PS10", "I6A-PC10", "I6A-PT1", "2001/05/02", "2001/05/01", "CA", False, True))
        Assert.Equal(70.0, CDbl(lines.Tables("PaymentDetail").Rows.Cast(Of DataRow).Single()("InvoiceAmount")))
        Dim returns As New DataSet
        Assert.True(p.Select_Detail_ByTransferMoney_Export(returns, "I6A-PS10", "I6A-PC10", "I6A-PT1", "2001/05/02", "2001/05/01", "CA", True, True))
        Assert.Equal(0, returns.Tables("PaymentDetail").Rows.Count)

        Assert.True(p.Update_ExportFlag_TransferMoney("I6A-PT1", 1))
        Assert.IsType(Of DateTime)(Scalar("SELECT ExportedDate FROM TransMoneyHeader WHERE DocNo = 'I6A-PT1'"))
        Dim after As New DataSet
        Assert.True(p.Select_TransferMoney(after))
        Assert.Empty(after.Tables("TransferMoneyHeader").Select("DocNo = 'I6A-PT1'"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Export_reads_keep_a_non_admin_user_to_the_branches_of_his_employee_code()
        Clean("I6A-P11", "I6A-P12")
        Exec("DELETE FROM Sales WHERE SalesNo = 'I6A-PS11'")
        Exec("INSERT INTO Sales(SalesNo, VanNo) VALUES('I6A-PS11', 'I6A-PV11')")
        Exec("DELETE FROM EmpOfBranch WHERE EmpCode = 'I6A-PE1'")
        Exec("INSERT INTO EmpOfBranch(EmpCode, BranchCode) VALUES('I6A-PE1', 'I6A-PB1')")
        AddHeader("I6A-P11", "2001/06/01", "P", "I6A-PS11", "I6A-PC11")
        AddHeader("I6A-P12", "2001/06/01", "P", "I6A-PS11", "I6A-PC11")
        Exec("UPDATE PaymentHeader SET BranchCode = CASE PaymentNo WHEN 'I6A-P11' THEN 'I6A-PB1' ELSE 'I6A-PB2' END WHERE SalesNo = 'I6A-PS11'")
        Dim p As New Payment
        Try
            mDeclaration.Login_Account.GroupID = "Sales"
            mDeclaration.Login_Account.UserID = "I6A-PU1"
            mDeclaration.Login_Account.EmpCode = "I6A-PE1"
            Assert.Equal({"I6A-P11"}, Rows(p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader"), "SalesNo = 'I6A-PS11'", "PaymentNo"))
            ' Without an employee code the user ID is looked up as one.
            mDeclaration.Login_Account.UserID = "I6A-PE1"
            mDeclaration.Login_Account.EmpCode = ""
            Assert.Equal({"I6A-P11"}, Rows(p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader"), "SalesNo = 'I6A-PS11'", "PaymentNo"))
            mDeclaration.Login_Account.GroupID = " Administrator "
            Assert.Equal({"I6A-P11", "I6A-P12"}, Rows(p.Select_Header_Export_Express(New DataSet, True).Tables("PaymentHeader"), "SalesNo = 'I6A-PS11'", "PaymentNo"))
        Finally
            mDeclaration.Login_Account.GroupID = "admin"
            mDeclaration.Login_Account.UserID = ""
        End Try
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
