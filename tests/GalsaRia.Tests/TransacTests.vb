''' <summary>
''' Sales documents (Transac*.vb): each area is run through the calls a caller makes,
''' then the rules they rest on. Every code starts with TRX; each test uses its own year.
''' </summary>
Public Class TransacTests
    Private Const Item1 As String = "TRX-I1", Unit1 As String = "TRXU", Cust As String = "TRX-C1"
    Private Const SalesNo As String = "TRXS", VanNo As String = "TRXV"
    Private ReadOnly t As New Transac

    Public Sub New()
        ' xUnit builds a new instance of this class for each Fact, so this runs before every test.
        ' Connect opens the library's shared connection only on the first call in the process. The
        ' login account is set before any Transac call. The seeds below are then replaced, so the
        ' joins the tests check (item description, unit name, customer, amphur, province, return
        ' type) meet known rows.
        Connect()
        mDeclaration.Login_Account = New UserAccount.UserAccountRecord With {.GroupID = "admin", .EmpCode = "", .UserID = "t6b"}
        Seed("Unit", "UnitCode", "UnitCode, UnitName", "'TRXU', 'Box'")
        Seed("Item", "ItemCode", "ItemCode, ItemDesc, UnitName, PackSize", "'TRX-I1', 'Soap TRX', 'Box', 12")
        Seed("Customer", "CustNo", "CustNo, CustName, PayType, AmphurCode, ProvCode", "'TRX-C1', 'Shop TRX', 'CA', 'ZT01', 'ZT'")
        Seed("Amphur", "AmphurCode", "AmphurCode, ProvCode, AmphurDesc", "'ZT01', 'ZT', 'Amphur Z'")
        Seed("Province", "ProvCode", "ProvCode, ProvDesc", "'ZT', 'Province Z'")
        Seed("Sales", "SalesNo", "SalesNo, VanNo, BranchCode", "'TRXS', 'TRXV', 'TRXB'")
        Seed("RouteInfo", "RouteNo", "RouteNo, SalesNo", "'TRXR', 'TRXS'")
        Seed("RefundType", "RTypeCode", "RTypeCode, RTypeDesc, IsIncrement", "'TRXR', 'Damaged', 1")
        ' The result is discarded here, so the Assert.Empty(Dialogs.Shown()) checks at the end of
        ' some tests are read against what the test body raised, not against what the seeding
        ' raised.
        Dialogs.Shown()
    End Sub

    ''' <summary>Replaces the row whose key is the first value.</summary>
    Private Shared Sub Seed(ByVal table As String, ByVal key As String, ByVal columns As String, ByVal values As String)
        ' The key value is the text before the first comma of values, quotes included. For
        ' example, "'TRXU', 'Box'" gives DELETE FROM Unit WHERE UnitCode = 'TRXU'. Deleting before
        ' inserting lets the seed run on every construction without a duplicate-key failure.
        Exec("DELETE FROM " & table & " WHERE " & key & " = " & values.Split(","c)(0))
        Exec("INSERT INTO " & table & "(" & columns & ") VALUES(" & values & ")")
    End Sub

    Private Shared Sub Clean(ByVal prefix As String)
        ' Each statement takes the prefix through String.Format, so Clean("TRX-H") removes header
        ' and detail rows of documents, orders and refunds whose numbers begin with TRX-H. Each
        ' test cleans its own prefix first, so rows left by an earlier run don't change its
        ' counts.
        For Each sql As String In {"DELETE FROM Transac_Header WHERE DocNo LIKE '{0}%'", "DELETE FROM Transac_Detail WHERE DocNo LIKE '{0}%'",
                                   "DELETE FROM OrderHeader WHERE OrderNo LIKE '{0}%'", "DELETE FROM OrderDetail WHERE OrderNo LIKE '{0}%'",
                                   "DELETE FROM RefundHeader WHERE RefundNo LIKE '{0}%'", "DELETE FROM RefundDetail WHERE RefundNo LIKE '{0}%'"}
            Exec(String.Format(sql, prefix))
        Next
    End Sub

    ''' <summary>
    ''' Only the key, type, date text (yyyy/MM/dd) and status vary; salesman, van and customer
    ''' always come from the seeded constants. Other fields keep their defaults unless a test sets
    ''' them on the returned object.
    ''' </summary>
    Private Shared Function Hdr(ByVal docNo As String, ByVal type As String, ByVal docDate As String, ByVal status As String) As Transac.TransacHeaderType
        Return New Transac.TransacHeaderType With {.DocNo = docNo, .TransacType = type, .DocDate = docDate, .DocStatus = status,
                                                   .SalesNo = SalesNo, .VanNo = VanNo, .CustNo = Cust}
    End Function

    ''' <summary>
    ''' Qty is in base units with UnitFactor 12, so a qty of 24 is two boxes. That is why QtyDisplay
    ''' later reads 2.0 for 24 and 3.0 for 36.
    ''' </summary>
    Private Shared Function Line(ByVal docNo As String, ByVal type As String, ByVal seq As Short, ByVal qty As Integer) As Transac.TransacDetailType
        Return New Transac.TransacDetailType With {.DocNo = docNo, .TransacType = type, .Seq = seq, .ItemCode = Item1, .Qty = qty,
                                                   .UnitCode = Unit1, .UnitFactor = 12, .Price = 120, .CurrentStock = "0"}
    End Function

    ''' <summary>A document made from an order or refund: RefNo names the source, SuggestQty its line 1.</summary>
    Private Sub CreateFrom(ByVal docNo As String, ByVal type As String, ByVal source As String, ByVal qty As Integer)
        ' The document date is fixed, and RefNo ties the new invoice or credit note to the order
        ' or refund it came from. The later TransferQty and ReturnedQty readers are run against
        ' that pair.
        Dim h As Transac.TransacHeaderType = Hdr(docNo, type, "2083/04/06", "N")
        h.RefNo = source
        Assert.True(t.Insert_TransacHeader(h))
        Dim l As Transac.TransacDetailType = Line(docNo, type, 1, qty)
        l.SuggestQty = 1
        ' The detail goes through the _OB add call, which is expected to report one row written.
        Assert.Equal(1S, t.AddTransacDetail_OB(l))
    End Sub

    ''' <summary>
    ''' Walks one invoice (type 3) through insert, read, edit and delete, checking both the
    ''' library's readers and the raw table.
    ''' </summary>
    <Fact>
    Public Sub Headers_and_lines_are_saved_read_edited_and_deleted()
        Clean("TRX-H")
        Dim h As Transac.TransacHeaderType = Hdr("TRX-H1", "3", "2081/02/03", "N")
        h.NetTotal = 107
        Assert.True(t.Insert_TransacHeader(h))
        Assert.Equal(1S, t.Insert_TransacDetail(Line("TRX-H1", "3", 1, 24)))
        Assert.True(t.Exist_Document("TRX-H1", "3"))
        Dim row As DataRow = t.GetTransacHeaderByDocNo("TRX-H1", "3").Tables("TransacHeader").Rows(0)
        ' The stored 2081/02/03 is read back as 03/02/2081, so the display column is
        ' day/month/year.
        Assert.Equal("03/02/2081", row("DocDateDisplay"))
        Assert.Equal(107.0, CDbl(row("NetTotal")))
        Dim lines As DataTable = t.GetTransacDetailByDocNo("TRX-H1", "3").Tables("TransacDetail")
        Assert.Equal("Soap TRX", lines.Rows(0)("ItemDesc"))
        Assert.Equal("Box", lines.Rows(0)("UnitName"))
        ' A second line under the same key is refused; the import call reports it in ERR.
        Assert.True(t.AddTransacDetail_Import(Line("TRX-H1", "3", 1, 1)) <= 0)
        Assert.Contains("Duplicate", t.ERR)

        ' The same header object is reused, so the update targets the same DocNo and TransacType
        ' key with the new status and total.
        h.DocStatus = "P" : h.NetTotal = 214
        Assert.True(t.Update_TransacHeader(h))
        Dim l As Transac.TransacDetailType = Line("TRX-H1", "3", 1, 36)
        l.TotalWeight = 3.5
        Assert.Equal(1S, t.EditTransacDetail(l))
        ' TotalWeight is read on the test's own connection, so the check does not depend on any
        ' library reader.
        Assert.Equal(3.5, CDbl(Scalar("SELECT TotalWeight FROM Transac_Detail WHERE DocNo = 'TRX-H1'")))
        ' The edited quantity 36 replaces the inserted 24 rather than adding to it.
        Assert.Equal(36, t.GetQtyFromTransacDetail("TRX-H1", "3", Item1))
        Dim stored As DataRow = Query("SELECT DocStatus, NetTotal, ModifiedDate FROM Transac_Header WHERE DocNo = 'TRX-H1'").Rows(0)
        Assert.Equal("P", stored("DocStatus"))
        Assert.Equal(214.0, CDbl(stored("NetTotal")))
        Assert.False(IsDBNull(stored("ModifiedDate")))

        ' Lines are deleted before the header. Afterwards neither the header check nor the line
        ' count finds anything.
        Assert.True(t.Delete_TransacDetail("TRX-H1", "3"))
        Assert.Equal(1S, t.DeleteTransacHeader("TRX-H1", "3"))
        Assert.False(t.Exist_Document("TRX-H1", "3"))
        Assert.Equal(0, t.Get_Detail_Count("TRX-H1", "3"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub AR_header_and_lines_are_added_and_edited()
        ' The AR tables are not covered by Clean, so their TRX-AR rows are removed directly.
        Exec("DELETE FROM ARHeader WHERE DocNo LIKE 'TRX-AR%'")
        Exec("DELETE FROM ARDetail WHERE DocNo LIKE 'TRX-AR%'")
        Dim h As Transac.TransacHeaderType = Hdr("TRX-AR1", "3", "2082/01/10", "N")
        h.NetTotal = 50 : h.OrderType = "VS"
        Assert.Equal(1S, t.AddARHeader(h))
        ' The header already exists from the previous call, so the import variant is expected to
        ' return False rather than add a second row.
        Assert.False(t.AddARHeader_Import(h))
        Dim l As Transac.TransacDetailType = Line("TRX-AR1", "3", 1, 12)
        l.NetAmount = 120 : l.AvgDiscPer = 5
        Assert.Equal(1S, t.AddARDetail(l))
        Assert.Equal(120.0, CDbl(Scalar("SELECT NetAmount FROM ARDetail WHERE DocNo = 'TRX-AR1' AND Seq = 1")))

        h.DocStatus = "P" : h.NetTotal = 60
        Assert.Equal(1S, t.EditARHeader(h))
        l.Qty = 24 : l.NetAmount = 240
        Assert.True(t.EditARDetail_Import(l))
        Dim row As DataRow = Query("SELECT DocStatus, NetTotal, OrderType, SalesNo FROM ARHeader WHERE DocNo = 'TRX-AR1'").Rows(0)
        ' OrderType and SalesNo were set before the first add. This checks that EditARHeader keeps
        ' them while changing the status.
        Assert.Equal({"P", "VS", SalesNo}, {CStr(row("DocStatus")), CStr(row("OrderType")), CStr(row("SalesNo"))})
        Assert.Equal(60.0, CDbl(row("NetTotal")))
        Dim d As DataRow = Query("SELECT Qty, NetAmount, UnitCode FROM ARDetail WHERE DocNo = 'TRX-AR1' AND Seq = 1").Rows(0)
        Assert.Equal(24, CInt(d("Qty")))
        Assert.Equal(240.0, CDbl(d("NetAmount")))
        ' UnitCode is expected to survive EditARDetail_Import unchanged, while Qty and NetAmount
        ' take the new 24 and 240.
        Assert.Equal(Unit1, d("UnitCode"))
    End Sub

    Private Shared Sub SeedOrder(ByVal orderNo As String)
        Exec("INSERT INTO OrderHeader(OrderNo, OrderDate, ShipDate, SalesNo, CustNo, OrderStatus, NetTotal, Export) VALUES('" & orderNo & "', '2083/04/05', '', 'TRXS', 'TRX-C1', 'N', 300, 0)")
        Exec("INSERT INTO OrderDetail(OrderNo, Seq, ItemCode, OrderQty, TransferQty, UnitCode, UnitFactor) VALUES('" & orderNo & "', 1, 'TRX-I1', 10, NULL, 'TRXU', 12), ('" & orderNo & "', 2, 'TRX-I1', 4, NULL, 'TRXU', 12)")
    End Sub

    <Fact>
    Public Sub An_order_is_read_for_its_invoice_and_its_status_moves_once()
        Clean("TRX-OB")
        SeedOrder("TRX-OB1")
        Dim head As DataRow = t.Get_OB_Header("TRX-OB1").Tables("OBHeader").Rows(0)
        ' OrderDate comes back as 05/04/2083, and the empty ShipDate gives an empty display string
        ' rather than a date.
        Assert.Equal("05/04/2083", head("ReqDateDisplay"))
        Assert.Equal("", head("ShipDateDisplay"))
        Assert.Equal(300.0, CDbl(head("NetTotal")))
        Dim lines As DataTable = t.Get_OB_DetailByDocNo("TRX-OB1").Tables("OBDetail")
        Assert.Equal({"1", "2"}, lines.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Seq"))))
        Assert.Equal("Soap TRX", lines.Rows(0)("ItemDesc"))
        Dim ds As New DataSet
        ' Select_OrderHeader fills the DataSet passed in. The test then reads its OrderHeader
        ' table.
        t.Select_OrderHeader(ds, "", "", "", True)
        Assert.Contains("TRX-OB1", Col(ds.Tables("OrderHeader"), "OrderNo"))
        Assert.Equal({"10", "4"}, Col(t.Select_OrderDetail(ds, "TRX-OB1").Tables("OrderDetail"), "OrderQty"))

        Assert.Equal("N", t.Get_OB_OrderStatus("TRX-OB1"))
        ' The last argument is matched against the current status. The order is 'N', so "D"
        ' changes no rows and "N" changes one.
        Assert.Equal(0S, t.UpdateDocStatus_OB("TRX-OB1", "P", "D"))
        Assert.Equal(1S, t.UpdateDocStatus_OB("TRX-OB1", "P", "N"))
        Assert.Equal("P", t.Get_OB_OrderStatus("TRX-OB1"))
        Assert.True(t.Update_Export_OrderHeader("TRX-OB1", 1S))
        ' Once its Export flag is set to 1, the order no longer appears in the listing that
        ' contained it above.
        Assert.DoesNotContain("TRX-OB1", Col(t.Select_OrderHeader(New DataSet, "", "", "", True).Tables("OrderHeader"), "OrderNo"))
    End Sub

    <Fact>
    Public Sub Order_quantities_are_carried_onto_the_invoice_until_delivered()
        Clean("TRX-OQ")
        SeedOrder("TRX-OQ1")
        ' Invoice TRX-OQ9 is made from order TRX-OQ1 with 6 units on its line.
        CreateFrom("TRX-OQ9", "3", "TRX-OQ1", 6)
        ' No TransferQty has been written yet, so the order counts as not delivered at all.
        Assert.False(t.Has_OB_Delivered("TRX-OQ1"))

        Assert.Equal(1S, t.UpdateOrder_Detail_OB_TransferQtyField("TRX-OQ1", 1, 6))
        Assert.True(t.Has_OB_Delivered("TRX-OQ1"))
        Assert.False(t.Get_OB_DeliveredCompletely("TRX-OQ1"))
        Dim inv As DataRow = t.GetTransacDetailByDocNo_CreateFrom_OB("TRX-OQ9", "3").Tables("TransacDetail").Rows(0)
        ' The invoice built from the order reads the carried 6 back as TransferQty next to its own
        ' Qty of 6.
        Assert.Equal(6, CInt(inv("TransferQty")))
        Assert.Equal(6, CInt(inv("Qty")))

        ' Each call adds to what was carried before.
        t.UpdateOrder_Detail_OB_TransferQtyField("TRX-OQ1", 1, 4)
        Assert.Equal(10, t.Get_OB_TransferQty("TRX-OQ1", Item1, 1))
        Assert.Equal(10, t.Get_OB_BookedQty("TRX-OQ1", Item1, 1))
        Assert.Equal({"2"}, Col(t.Get_OB_DetailByDocNo("TRX-OQ1").Tables("OBDetail"), "Seq"))
        t.UpdateOrder_Detail_OB_TransferQtyField("TRX-OQ1", 2, 4)
        Assert.True(t.Get_OB_DeliveredCompletely("TRX-OQ1"))
        Assert.Empty(t.Get_OB_DetailByDocNo("TRX-OQ1").Tables("OBDetail").Rows)
        Assert.Equal(2, t.Get_OB_DetailByDocNo_View_ALL("TRX-OQ1").Tables("OBDetail").Rows.Count)
    End Sub

    <Fact>
    Public Sub A_credit_note_lists_its_lines_and_posted_return_quantity()
        Clean("TRX-CN")
        ' Type 4 is the credit-note document here, and its RefNo names an invoice.
        Dim h As Transac.TransacHeaderType = Hdr("TRX-CN1", "4", "2084/05/06", "N")
        h.RefNo = "TRX-INV1" : h.TotalAfterDisc = 90
        Assert.True(t.Insert_TransacHeader(h))
        Dim l As Transac.TransacDetailType = Line("TRX-CN1", "4", 1, 24)
        ' The expected myNetAmount below is 240 - 10 - 5 = 225. That is NetAmount less AvgDiscPer
        ' less AvgDiscBaht, taken as amounts.
        l.RTypeCode = "TRXR" : l.NetAmount = 240 : l.AvgDiscPer = 10 : l.AvgDiscBaht = 5
        Assert.Equal(1S, t.Insert_TransacDetail(l))

        Dim heads As DataTable = t.GetCNHeaderBySalesByTime(True, SalesNo, "2084/05/01", "2084/05/31").Tables("RefundHeader")
        Assert.Equal({"TRX-CN1"}, heads.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DocNo"))))
        Assert.Equal("06/05/2084", heads.Rows(0)("DocDateDisplay"))
        Assert.Equal("Shop TRX", heads.Rows(0)("CustName"))
        Dim d As DataRow = t.GetCNDetailByDocNo("TRX-CN1").Tables("RefundDetail").Rows(0)
        ' 24 base units over UnitFactor 12 display as 2.
        Assert.Equal(2.0, CDbl(d("QtyDisplay")))
        Assert.Equal(225.0, CDbl(d("myNetAmount")))
        Assert.Equal("Damaged", d("RTypeDesc"))
        ' The return type read for the document is the RTypeCode of its line.
        Assert.Equal("TRXR", t.Get_Detail_ReturnType("TRX-CN1", "4"))

        ' Only a posted ('P') credit note counts as returned.
        Assert.Equal(0, t.Get_Return_Qty("TRX-CN1", Item1))
        Assert.Equal(1S, t.UpdateDocStatus1("TRX-CN1", "4", "P", "N"))
        Assert.Equal(24, t.Get_Return_Qty("TRX-CN1", Item1))
        ' The salesman range is given as the same code at both ends, so only TRXS refunds in May
        ' 2084 are candidates.
        Assert.Contains("TRX-CN1", Col(t.GetRefundNo("2084/05/01", "2084/05/31", SalesNo, SalesNo).Tables("RefundHeader"), "DocNo"))
    End Sub

    Private Shared Sub SeedRefund(ByVal refundNo As String, ByVal refundDate As String)
        Exec("INSERT INTO RefundHeader(RefundNo, RefundDate, SalesNo, CustNo, RefundStatus, NetTotal, Export) VALUES('" & refundNo & "', '" & refundDate & "', 'TRXS', 'TRX-C1', 'N', 100, 0)")
        Exec("INSERT INTO RefundDetail(RefundNo, Seq, ItemCode, RTypeCode, RefundQty, ReturnedQty, UnitCode, UnitFactor, NetAmount, AvgDiscPerAmt, AvgDiscBaht) VALUES('" & refundNo & "', 1, 'TRX-I1', 'TRXR', 24, NULL, 'TRXU', 12, 100, 5, 3), ('" & refundNo & "', 2, 'TRX-I1', 'NONE', 6, NULL, 'TRXU', 1, 30, 0, 0)")
    End Sub

    <Fact>
    Public Sub Returns_are_listed_by_salesman_with_their_return_type()
        Clean("TRX-RT")
        SeedRefund("TRX-RT1", "2085/06/07")
        Dim heads As DataTable = t.GetReturnHeaderBySalesByTime(True, SalesNo, "2085/06/01", "2085/06/30").Tables("RefundHeader")
        Assert.Equal({"TRX-RT1"}, heads.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("RefundNo"))))
        Assert.Equal("07/06/2085", heads.Rows(0)("DocDateDisplay"))
        Assert.Equal("Shop TRX", heads.Rows(0)("CustName"))

        Dim lines As DataTable = t.GetReturnDetailByDocNo("TRX-RT1").Tables("RefundDetail")
        Assert.Equal(2.0, CDbl(lines.Rows(0)("QtyDisplay")))
        ' 100 - 5 - 3 = 92, the same NetAmount less AvgDiscPerAmt less AvgDiscBaht rule as the
        ' credit note.
        Assert.Equal(92.0, CDbl(lines.Rows(0)("myNetAmount")))
        Assert.Equal("Damaged", lines.Rows(0)("RTypeDesc"))
        Assert.True(IsDBNull(lines.Rows(1)("RTypeDesc")))
        ' The 1 returned is the IsIncrement value seeded for TRXR.
        Assert.Equal(1, t.Get_ReturnType("TRXR"))
        Assert.Equal("Damaged", t.Get_ReturnType_Description("TRXR"))
        Dim ds As New DataSet
        ' Row order is not fixed, so the quantities are sorted as strings, where "24" comes before
        ' "6".
        Assert.Equal({"24", "6"}, Col(t.Select_RefundDetail(ds, "TRX-RT1").Tables("RefundDetail"), "RefundQty").OrderBy(Function(q) q))
    End Sub

    <Fact>
    Public Sub Refund_quantities_are_carried_onto_the_credit_note_until_returned()
        Clean("TRX-PC")
        SeedRefund("TRX-PC1", "2086/01/02")
        ' The pre-credit-note header comes from RefundHeader, with RefundDate 2086/01/02 shown as
        ' 02/01/2086.
        Assert.Equal("02/01/2086", t.Get_PreCN_Header("TRX-PC1").Tables("Header").Rows(0)("ReqDateDisplay"))
        ' As with orders, the move to 'P' happens only when the given current status matches the
        ' stored 'N'.
        Assert.Equal(0S, t.UpdateDocStatus_CN("TRX-PC1", "P", "D"))
        Assert.Equal(1S, t.UpdateDocStatus_CN("TRX-PC1", "P", "N"))
        Assert.Equal("P", t.Get_PreCN_Status("TRX-PC1"))

        ' Credit note TRX-PC9 is made from refund TRX-PC1 with 12 units.
        CreateFrom("TRX-PC9", "4", "TRX-PC1", 12)
        Assert.False(t.Has_CN_Returned("TRX-PC1"))

        Assert.Equal(1S, t.UpdateRefund_Detail_CN_TransferQtyField("TRX-PC1", 1, 12))
        Assert.True(t.Has_CN_Returned("TRX-PC1"))
        Assert.False(t.Get_CN_ReturnedCompletely("TRX-PC1"))
        Assert.Equal(12, CInt(t.GetTransacDetailByDocNo_CreateFrom_CN("TRX-PC9", "4").Tables("TransacDetail").Rows(0)("ReturnedQty")))
        t.UpdateRefund_Detail_CN_TransferQtyField("TRX-PC1", 1, 12)
        Assert.Equal({"2"}, Col(t.Get_PreCN_DetailByDocNo("TRX-PC1").Tables("Detail"), "Seq"))
        t.UpdateRefund_Detail_CN_TransferQtyField("TRX-PC1", 2, 6)
        Assert.True(t.Get_CN_ReturnedCompletely("TRX-PC1"))
        Assert.Empty(t.Get_PreCN_DetailByDocNo("TRX-PC1").Tables("Detail").Rows)
        ' After all calls, the View_ALL reader shows each line's ReturnedQty equal to its
        ' RefundQty: 24 and 6.
        Assert.Equal({"24", "6"}, Col(t.Get_CN_DetailByDocNo_View_ALL("TRX-PC1").Tables("Detail"), "ReturnedQty"))
    End Sub

    <Fact>
    Public Sub Finished_transfers_with_a_requisition_are_listed_with_their_lines()
        Clean("TRX-TR")
        ' Of the three transfers (type 1), only the first is both finished ('F') and given a
        ' RefNo. Only it is expected in the listing.
        Dim done As Transac.TransacHeaderType = Hdr("TRX-TR1", "1", "2087/03/04", "F")
        done.RefNo = "REQ-1" : done.UpdateStk = 1 : done.Date1 = "2087/03/04"
        Dim open As Transac.TransacHeaderType = Hdr("TRX-TR2", "1", "2087/03/04", "N")
        open.RefNo = "REQ-2"
        Dim noRef As Transac.TransacHeaderType = Hdr("TRX-TR3", "1", "2087/03/04", "F")
        For Each h As Transac.TransacHeaderType In {done, open, noRef}
            Assert.True(t.Insert_TransacHeader(h))
        Next
        Dim l As Transac.TransacDetailType = Line("TRX-TR1", "1", 1, 36)
        l.TranNote = "to van"
        Assert.Equal(1S, t.Insert_TransacDetail(l))

        ' TRX-TR2 is still 'N' and TRX-TR3 has no RefNo, so the result filtered by salesman and
        ' March 2087 holds TRX-TR1 alone.
        Dim heads As DataTable = t.GetTransferHeaderBySalesByTime(True, SalesNo, "2087/03/01", "2087/03/31").Tables("TransferHeader")
        Assert.Equal({"TRX-TR1"}, heads.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DocNo"))))
        Assert.Equal("04/03/2087", heads.Rows(0)("DocDateDisplay"))
        Dim d As DataRow = t.GetTransferDetailByDocNo("TRX-TR1").Tables("TransferDetail").Rows(0)
        Assert.Equal(3.0, CDbl(d("QtyDisplay")))
        Assert.Equal("to van", d("TranNote"))
        ' On 2087/03/04 the requisition quantity is the 36 base units of TRX-TR1's line. The next
        ' day has none, so it reads 0.
        Assert.Equal(36, t.GetRequisitionQty(SalesNo, "2087/03/04"))
        Assert.Equal(0, t.GetRequisitionQty(SalesNo, "2087/03/05"))
    End Sub

    <Fact>
    Public Sub Period_summaries_list_open_periods_and_total_the_period()
        Clean("TRX-PE")
        ' January is open, February is marked EndPeriod, and March is cancelled. Each document
        ' gets one line of 10.
        Dim jan As Transac.TransacHeaderType = Hdr("TRX-PE1", "3", "2089/01/15", "P")
        Dim feb As Transac.TransacHeaderType = Hdr("TRX-PE2", "3", "2089/02/15", "P")
        feb.EndPeriod = 1
        Dim mar As Transac.TransacHeaderType = Hdr("TRX-PE3", "3", "2089/03/15", "C")
        For Each h As Transac.TransacHeaderType In {jan, feb, mar}
            Assert.True(t.Insert_TransacHeader(h))
            Assert.Equal(1S, t.Insert_TransacDetail(Line(h.DocNo, "3", 1, 10)))
        Next
        Dim ds As New DataSet
        ' Only 2089/01 is listed among these months. The closed February and the cancelled-only
        ' March are not.
        Dim periods As List(Of String) = Col(t.Select_EndPeriod(ds).Tables("Period"), "Period")
        Assert.Contains("2089/01", periods)
        Assert.DoesNotContain("2089/02", periods)
        Assert.DoesNotContain("2089/03", periods)
        ' The current period is listed even when it is already closed.
        Assert.Contains("2089/02", Col(t.Select_EndPeriod(New DataSet, "2089/02").Tables("Period"), "Period"))
        Assert.Contains("2089", t.GetYear().Rows.Cast(Of DataRow).Select(Function(r) r("DocYear").ToString()))
        ' The total is 10 + 10 + 10 = 30 over January to March. The cancelled March document and
        ' the closed February one are counted too.
        Assert.Equal(30L, t.Get_Coverage(VanNo, Item1, "2089/01", "2089/03"))
        ' A total past the Integer range comes back whole.
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-PE4", "3", "2089/04/15", "P")))
        ' Each line holds 2,000,000,000, which fits an Integer. Their sum, 4,000,000,000, is
        ' beyond Integer.MaxValue (2,147,483,647), so the Long result checks that no narrowing
        ' happens.
        Assert.Equal(1S, t.Insert_TransacDetail(Line("TRX-PE4", "3", 1, 2000000000)))
        Assert.Equal(1S, t.Insert_TransacDetail(Line("TRX-PE4", "3", 2, 2000000000)))
        Assert.Equal(4000000000L, t.Get_Coverage(VanNo, Item1, "2089/04", "2089/04"))

        ' January and February are both 'P', so the two cash headers of salesman TRXS in that
        ' range are the ones counted.
        Dim cash As DataTable = t.GetSalesHeaderCashByDateByStatus_("2089/01/01", "2089/02/28", "P", False).Tables("SalesHeaderCash")
        Assert.Equal(2, cash.Rows.Cast(Of DataRow).Count(Function(r) CStr(r("SalesNo")) = SalesNo))
        Dim sums As DataRow = t.GetSalesDetailCashByRoute_("2089/01/01", "2089/02/28", "TRXR", "P").Tables("SalesDetailCash").Rows(0)
        ' Route TRXR belongs to salesman TRXS in RouteInfo, so its period total is the two January
        ' and February lines, 10 + 10 = 20.
        Assert.Equal(20, CInt(sums("SumQty")))
    End Sub

    <Fact>
    Public Sub Export_reads_unexported_documents_and_flags_them()
        Clean("TRX-EX")
        Dim h As Transac.TransacHeaderType = Hdr("TRX-EX1", "3", "2090/01/20", "P")
        ' HeaderDiscount is expected to be CustDisc 2 plus DiscBaht 3, giving 5.
        h.CustDisc = 2 : h.DiscBaht = 3
        Assert.True(t.Insert_TransacHeader(h))
        Dim l As Transac.TransacDetailType = Line("TRX-EX1", "3", 1, 12)
        ' DetailDiscount is expected as ItemDisc 4, and IsIncrement comes from the TRXR return
        ' type through RTypeCode.
        l.ItemDisc = 4 : l.RTypeCode = "TRXR"
        Assert.Equal(1S, t.Insert_TransacDetail(l))
        ' Readers by date and status leave out a cancelled document and one of another month.
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-EX2", "3", "2090/01/21", "C")))
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-EX3", "3", "2090/03/01", "P")))
        ' Three readers are checked with the same date range and status. Their rows are narrowed
        ' to the TRX-EX prefix, because other January 2090 rows may be present.
        For Each picked As DataTable In {t.Select_TransacHeader(New DataSet, "3", "2090/01/01", "2090/01/31", "P", True).Tables(0),
                                         t.Select_TransacHeader(New DataSet, "3", "2090/01/01", "2090/01/31", "P", True, False).Tables(0),
                                         t.GetTransacHeaderByDateByStatus11111("3", "2090/01/01", "2090/01/31", "P", True).Tables(0)}
            Assert.Equal({"TRX-EX1"}, Col(picked, "DocNo").Where(Function(n) n.StartsWith("TRX-EX")))
        Next

        Dim ds As New DataSet
        ' The type and status lists are passed as already-quoted, comma-separated text, not as
        ' single values.
        t.Select_Transac_Header(ds, "'3','4'", "'P','C'", True)
        Dim row As DataRow = ds.Tables("Transac_Header").Select("DocNo = 'TRX-EX1'").Single()
        ' The customer's AmphurCode and ProvCode lead to the seeded district and province names.
        Assert.Equal({"Shop TRX", "Amphur Z", "Province Z"}, {CStr(row("CustName")), CStr(row("AmphurDesc")), CStr(row("ProvDesc"))})
        Assert.Equal(5.0, CDbl(row("HeaderDiscount")))
        Dim d As DataRow = t.Select_Transac_Detail(New DataSet, "TRX-EX1", "3").Tables("Transac_Detail").Rows(0)
        Assert.Equal(4.0, CDbl(d("DetailDiscount")))
        Assert.Equal(1, CInt(d("IsIncrement")))

        Assert.True(t.Update_ExportFlag("TRX-EX1", "3", 1S))
        Dim again As New DataSet
        t.Select_Transac_Header(again, "'3','4'", "'P','C'", True)
        ' After the flag is set to 1, the same reader no longer returns the document.
        Assert.Empty(again.Tables("Transac_Header").Select("DocNo = 'TRX-EX1'"))
        Assert.Equal(1, CInt(Scalar("SELECT Export FROM Transac_Header WHERE DocNo = 'TRX-EX1'")))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Document_status_changes_only_from_the_status_each_call_expects()
        Clean("TRX-ST")
        ' The document starts in 'D', from which cancelling is refused.
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-ST1", "3", "2091/01/01", "D")))
        Assert.False(t.Cancel_Document("TRX-ST1", "3"))
        Assert.True(t.ChangeStatus_D_to_N("TRX-ST1", "3"))
        ' The document is now 'N', so a second D-to-N change finds nothing to move.
        Assert.False(t.ChangeStatus_D_to_N("TRX-ST1", "3"))
        Assert.True(t.Cancel_Document("TRX-ST1", "3"))
        Dim row As DataRow = Query("SELECT DocStatus, CanceledDate FROM Transac_Header WHERE DocNo = 'TRX-ST1'").Rows(0)
        Assert.Equal("C", row("DocStatus"))
        Assert.False(IsDBNull(row("CanceledDate")))
        ' The document is already 'C' at this point, and this call is expected to change no rows.
        Assert.Equal(0S, t.UpdateDocStatus_ToCancel("TRX-ST1", "3", "X"))
        Assert.False(t.Cancel_Document("TRX-ST1", "3", "N"))
        ' Without an old status, the call moves the document from 'C' back to 'N', ready for the
        ' stock and approval checks.
        Assert.Equal(1S, t.UpdateDocStatus1("TRX-ST1", "3", "N"))

        ' Stock update and approval are one-time marks.
        Assert.False(t.GetUpdateStockFlag("TRX-ST1", "3"))
        ' The second call returns False because the stock mark is already set. Approval below
        ' behaves the same way.
        Assert.True(t.UpdateStock_Document("TRX-ST1", "3"))
        Assert.False(t.UpdateStock_Document("TRX-ST1", "3"))
        Assert.True(t.GetUpdateStockFlag("TRX-ST1", "3"))
        Assert.False(t.Get_Approved("TRX-ST1", "3"))
        Assert.True(t.Approved_Document("TRX-ST1", "3"))
        Assert.False(t.Approved_Document("TRX-ST1", "3"))
        ' The approval reader is also called here with the document number alone.
        Assert.True(t.Get_Approved("TRX-ST1"))
        row = Query("SELECT UpdateStkDate, ApprovedDate FROM Transac_Header WHERE DocNo = 'TRX-ST1'").Rows(0)
        Assert.False(IsDBNull(row("UpdateStkDate")) OrElse IsDBNull(row("ApprovedDate")))
    End Sub

    <Fact>
    Public Sub Export_flags_mark_only_unexported_documents_and_keep_the_change_stamp()
        Clean("TRX-EF")
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-EF1", "3", "2092/01/01", "P")))
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-EF2", "3", "2092/01/02", "P")))
        ' last_modified is pinned to a fixed stamp, so the token read next is known exactly.
        Exec("UPDATE Transac_Header SET last_modified = '2000-01-01 00:00:00' WHERE DocNo LIKE 'TRX-EF%'")
        Dim token As String = t.GetTransac_Modified("TRX-EF1", "3")
        Assert.Equal("2000-01-01 00:00:00", token)

        Assert.True(t.Update_ExportFlag("TRX-EF1", "3", 1S))
        ' Setting the export flag leaves last_modified at the pinned stamp, so the document does
        ' not count as modified.
        Assert.False(t.HasTransac_Modified("TRX-EF1", "3", token))
        ' A later flag of 2 still reports success, but the stored Export stays 1, because only an
        ' unexported document is marked.
        Assert.True(t.Update_ExportFlag("TRX-EF1", "3", 2S))
        Assert.Equal(1, CInt(Scalar("SELECT Export FROM Transac_Header WHERE DocNo = 'TRX-EF1'")))
        ' ExportedDate is written on the first export only.
        Assert.True(t.Export_Document("TRX-EF2", "3"))
        Assert.False(t.HasTransac_Modified("TRX-EF2", "3", token))
        ' ExportedDate is overwritten by hand. If the next export wrote the date again, the 2001
        ' value would be lost.
        Exec("UPDATE Transac_Header SET ExportedDate = '2001-01-01 00:00:00' WHERE DocNo = 'TRX-EF2'")
        Assert.True(t.Export_Document("TRX-EF2", "3"))
        Assert.Equal("2001-01-01 00:00:00", CStr(Scalar("SELECT CAST(ExportedDate AS CHAR) FROM Transac_Header WHERE DocNo = 'TRX-EF2'")))

        ' The date-range call overwrites whatever flag the documents carry.
        Assert.Equal(2S, t.UpdateExportFlag("2092/01/01", "2092/01/31", "3", 0))
        Assert.Equal({"0", "0"}, Col(Query("SELECT Export FROM Transac_Header WHERE DocNo LIKE 'TRX-EF%' ORDER BY DocNo"), "Export"))
        Assert.False(t.HasTransac_Modified("TRX-EF1", "3", token))
        ' A status change, unlike the export calls, is expected to move last_modified away from
        ' the pinned token.
        Assert.Equal(1S, t.UpdateDocStatus1("TRX-EF1", "3", "C"))
        Assert.True(t.HasTransac_Modified("TRX-EF1", "3", token))
    End Sub

    <Fact>
    Public Sub Documents_whose_header_discounts_differ_from_their_lines_are_listed()
        Clean("TRX-DF")
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-DF1", "3", "2093/01/01", "P")))
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-DF2", "3", "2093/01/01", "P")))
        ' Both headers carry CustDisc 5 and zeros elsewhere. TRX-DF1's line averages add up to 5,
        ' while TRX-DF2's add up to only 3.
        Exec("UPDATE Transac_Header SET CustDisc = 5, ShopTypeDisc = 0, DiscPerAmt = 0, DiscBaht = 0, TotalCoupon = 0 WHERE DocNo LIKE 'TRX-DF%'",
             "INSERT INTO Transac_Detail(DocNo,TransacType,Seq,AvgCustDisc,AvgShopTypeDisc,AvgDiscPer,AvgDiscBaht,AvgDiscCoupon) VALUES('TRX-DF1','3',1,5,0,0,0,0),('TRX-DF2','3',1,3,0,0,0,0)")
        ' Only TRX-DF2, whose line total of 3 differs from the header's 5, is expected in the
        ' difference list.
        Assert.Equal({"TRX-DF2"}, Codes(t.Select_Transac_Diff(New DataSet, "2093/01/01").Tables("Transac_Header"), "DocNo", "TRX-DF"))
    End Sub

    <Fact>
    Public Sub Periods_are_read_from_the_year_and_month_of_DocDate()
        Clean("TRX-YM")
        For Each h As Transac.TransacHeaderType In {Hdr("TRX-YM1", "3", "2093/01/10", "P"), Hdr("TRX-YM2", "3", "2093/02/10", "P")}
            Assert.True(t.Insert_TransacHeader(h))
            Assert.Equal(1S, t.Insert_TransacDetail(Line(h.DocNo, "3", 1, 10)))
        Next
        ' Periods are listed as yyyy/MM text under the DocYear column, so 2093/02 appears for the
        ' February document.
        Assert.Contains("2093/02", Col(t.GetPeriod(), "DocYear"))
        Dim later As DataRow() = t.GetTransac("2093/01", VanNo, Item1).Tables("Transac").Select("DocNo LIKE 'TRX-YM%'")
        ' Given 2093/01, only the February document comes back, with DocPeriod 2093/02.
        Assert.Equal({"2093/02"}, later.Select(Function(r) CStr(r("DocPeriod"))))
    End Sub

    <Fact>
    Public Sub Period_readers_sum_the_invoice_lines_of_the_months_and_the_route()
        Clean("TRX-YP")
        ' TRX-YP2 belongs to another salesman and has 20 units. TRX-YP3 falls in April, outside
        ' the range. TRX-YP4 is cancelled.
        Dim other As Transac.TransacHeaderType = Hdr("TRX-YP2", "3", "2094/02/10", "P")
        other.SalesNo = "TRXS2"
        For Each h As Transac.TransacHeaderType In {Hdr("TRX-YP1", "3", "2094/01/10", "P"), other,
                                                    Hdr("TRX-YP3", "3", "2094/04/10", "P"), Hdr("TRX-YP4", "3", "2094/01/20", "C")}
            Assert.True(t.Insert_TransacHeader(h))
            Assert.Equal(1S, t.Insert_TransacDetail(Line(h.DocNo, "3", 1, If(h.DocNo = "TRX-YP2", 20, 10))))
        Next
        Dim items As DataTable = t.GetTotalItemByPeriod("2094/01", "2094/03").Tables("SalesTransac")
        ' The January to March total is 10 (YP1) + 20 (YP2) = 30. The April and cancelled lines
        ' are left out.
        Assert.Equal({"30"}, Col(items, "SumQty"))
        Assert.Equal({"Soap TRX"}, Col(items, "ItemDesc"))
        items = t.GetTotalItemByRouteByPeriod("TRXR", "2094/01", "2094/03").Tables("SalesTransac")
        ' Only salesman TRXS is on route TRXR, so the route total drops YP2's 20 and leaves 10.
        Assert.Equal({"TRXR|10"}, items.Rows.Cast(Of DataRow).Select(Function(r) r("RouteNo") & "|" & r("SumQty")))
        Dim months As DataTable = t.GetSummarySalesTransacByPeriod("2094/01", "2094/03").Tables("SalesTransac")
        ' Per month, January holds 10 and February holds YP2's 20. March has no rows.
        Assert.Equal({"2094/01|10", "2094/02|20"}, months.Rows.Cast(Of DataRow).Select(Function(r) r("DocPeriod") & "|" & r("SumQty")))
        months = t.GetSummarySalesTransacByRouteByPeriod("TRXR", "2094/01", "2094/03").Tables("SalesTransac")
        ' By route and month, only January's 10 from salesman TRXS remains.
        Assert.Equal({"TRXR|2094/01|10"}, months.Rows.Cast(Of DataRow).Select(Function(r) r("RouteNo") & "|" & r("DocPeriod") & "|" & r("SumQty")))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub A_status_moves_only_from_the_old_status_given()
        Clean("TRX-OS")
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-OS1", "3", "2095/01/01", "D")))
        Assert.True(t.Insert_TransacHeader(Hdr("TRX-OS2", "3", "2095/01/01", "N")))
        ' TRX-OS1 is 'D', matching the old status, so one row moves to 'P'. TRX-OS2 is 'N', so
        ' none moves and it stays 'N'.
        Assert.Equal(1S, t.UpdateDocStatus1("TRX-OS1", "3", "P", "D"))
        Assert.Equal(0S, t.UpdateDocStatus1("TRX-OS2", "3", "P", "D"))
        Assert.Equal({"P", "N"}, Col(Query("SELECT DocStatus FROM Transac_Header WHERE DocNo LIKE 'TRX-OS%' ORDER BY DocNo"), "DocStatus"))
    End Sub

    <Fact>
    Public Sub The_requisition_quantity_is_the_total_of_its_lines()
        Clean("TRX-RQ")
        Dim h As Transac.TransacHeaderType = Hdr("TRX-RQ1", "1", "2096/01/04", "F")
        h.UpdateStk = 1 : h.Date1 = "2096/01/04"
        Assert.True(t.Insert_TransacHeader(h))
        Assert.Equal(1S, t.Insert_TransacDetail(Line("TRX-RQ1", "1", 1, 36)))
        Assert.Equal(1S, t.Insert_TransacDetail(Line("TRX-RQ1", "1", 2, 12)))
        ' Both lines of the requisition count: 36 + 12 = 48 base units on 2096/01/04.
        Assert.Equal(48, t.GetRequisitionQty(SalesNo, "2096/01/04"))
    End Sub
End Class
