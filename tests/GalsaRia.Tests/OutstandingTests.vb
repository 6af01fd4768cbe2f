''' <summary>
''' Outstanding invoices against MariaDB. Codes start with OST.
''' </summary>
Public Class OutstandingTests
    ''' <summary>
    ''' Every test opens the database connection first. All rows here use codes that start with OST,
    ''' so each test's DELETEs clear only its own rows from an earlier run.
    ''' </summary>
    Public Sub New()
        Connect()
    End Sub

    ''' <summary>
    ''' The invoice date takes its day from the last character of the invoice number, so "OSTI1" is
    ''' dated 2024-03-01 and "OSTI3" 2024-03-03; the date-range reads below depend on this. Each
    ''' invoice starts unpaid, with a balance of 500.
    ''' </summary>
    Private Shared Function Invoice(ByVal cust As String, ByVal inv As String, ByVal completely As Short) As Outstanding.OutstandingType
        Return New Outstanding.OutstandingType With {.CustNo = cust, .InvNumber = inv, .InvDate = "2024-03-0" & inv.Last(), .Balance = 500, .PayTotal = 0, .Completely = completely}
    End Function

    <Fact>
    Public Sub An_invoice_is_added_found_paid_and_removed()
        Exec("DELETE FROM Outstanding WHERE CustNo = 'OSTA'")
        Dim os As New Outstanding
        Dim rec As Outstanding.OutstandingType = Invoice("OSTA", "OSTI1", 0)
        Assert.Equal(1S, os.AddOutstanding(rec))
        Assert.True(os.IsExistOutstanding("OSTA", "OSTI1"))

        ' Paying in full means a PayTotal equal to the 500 balance and Completely set to 1.
        ' EditOutstanding returns the number of rows changed, here 1.
        rec.PayTotal = 500
        rec.Completely = 1
        Assert.Equal(1S, os.EditOutstanding(rec))
        Dim row As DataRow = os.GetOutstandingByCustByInv("OSTA", "OSTI1").Tables("Outstanding").Rows(0)
        Assert.Equal(500.0, CDbl(row("PayTotal")))
        Assert.Equal(1, CInt(row("Completely")))

        Assert.Equal(1S, os.DeleteOutstandingByCustByInv("OSTA", "OSTI1"))
        Assert.False(os.IsExistOutstanding("OSTA", "OSTI1"))
    End Sub

    <Fact>
    Public Sub Outstanding_is_listed_by_customer_trip_group_status_and_salesman()
        Exec("DELETE FROM Outstanding WHERE CustNo LIKE 'OST%'")
        Exec("DELETE FROM Customer WHERE CustNo LIKE 'OST%'")
        ' OSTB is in group OSTG on route OSTR, and OSTC is in another group on another route. That
        ' keeps OSTC out of the group, route and salesman reads.
        Exec("INSERT INTO Customer(CustNo, CustName, GroupCode, RouteNo, OneTime) VALUES('OSTB', 'Shop B', 'OSTG', 'OSTR', 0), ('OSTC', 'Shop C', 'OSTH', 'OSTR2', 0)")
        Exec("DELETE FROM CustomerRoute WHERE RouteNo = 'OSTR'")
        Exec("INSERT INTO CustomerRoute(CustNo, RouteNo) VALUES('OSTB', 'OSTR')")
        Exec("DELETE FROM RouteInfo WHERE SalesNo = 'OSTS'")
        Exec("INSERT INTO RouteInfo(RouteNo, SalesNo) VALUES('OSTR', 'OSTS')")
        Dim os As New Outstanding
        os.AddOutstanding(Invoice("OSTB", "OSTI1", 0))
        os.AddOutstanding(Invoice("OSTB", "OSTI2", 1))
        os.AddOutstanding(Invoice("OSTC", "OSTI3", 0))

        Assert.Equal(2, os.GetOutstandingByCust("OSTB").Tables("Outstanding").Rows.Count)
        ' OSTB is tied to route OSTR through CustomerRoute, so the route read gives OSTB's two
        ' invoices. OSTC's invoice is not among them.
        Assert.Equal(2, os.GetOutstandingByRoute("OSTR").Tables("Outstanding").Rows.Count)
        ' A one-day range on 2024-03-01 keeps only OSTI1, because OSTI2 is dated the 2nd and OSTI3
        ' belongs to group OSTH.
        Dim t As DataTable = os.GetOutstandingByTripGroupByDate("OSTG", "2024-03-01", "2024-03-01").Tables("Outstanding")
        Assert.Equal("OSTI1", t.Rows.Cast(Of DataRow).Single()("InvNumber"))
        ' Across the 1st to the 9th, status 1 keeps only OSTI2, the one invoice added with
        ' Completely = 1.
        t = os.GetOutstandingByTripGroupByDateByStatus("OSTG", "2024-03-01", "2024-03-09", 1).Tables("Outstanding")
        Assert.Equal("OSTI2", t.Rows.Cast(Of DataRow).Single()("InvNumber"))

        ' The time filters read the date part of last_modified, stamped by MariaDB.
        Dim today As String = CStr(Scalar("SELECT LEFT(CURRENT_TIMESTAMP, 10)"))
        ' RouteInfo gives route OSTR to salesman OSTS, so his read for today returns OSTB's two
        ' invoices.
        t = os.GetOutstandingBySalesByTime("OSTS", today, today).Tables("Outstanding")
        Assert.Equal({"OSTI1", "OSTI2"}, Col(t, "InvNumber"))
        ' The LIKE filter counts only this test's three rows, because other rows written today may
        ' share the table.
        Assert.Equal(3, os.GetOutstandingByTime(today, today).Tables("Outstanding").Select("CustNo LIKE 'OST%'").Length)
        Assert.Equal(0, os.GetOutstandingByTime("2000-01-01", "2000-01-02").Tables("Outstanding").Select("CustNo LIKE 'OST%'").Length)

        ' OSTI3 moves from OSTC to OSTB first, so the delete by OSTB then removes three rows.
        Assert.Equal(1S, os.EditCustNoOfOutstanding("OSTI3", "OSTC", "OSTB"))
        Assert.Equal(3S, os.DeleteOutstandingByCust("OSTB"))
    End Sub

    <Fact>
    Public Sub Import_of_an_invoice_reports_a_duplicate_through_ERR()
        Exec("DELETE FROM Outstanding WHERE CustNo = 'OSTD'")
        Dim os As New Outstanding
        ' ERR is cleared so that the Contains check sees only the message from this call.
        os.ERR = ""
        Assert.True(os.AddOutstanding_Import(Invoice("OSTD", "OSTI1", 0)))
        ' Importing the same customer and invoice a second time returns False and leaves the
        ' database's duplicate-key text in ERR.
        Assert.False(os.AddOutstanding_Import(Invoice("OSTD", "OSTI1", 0)))
        Assert.Contains("Duplicate", os.ERR)
        os.ERR = ""
        ' An import edit of an invoice that does not exist returns False. Editing the existing one
        ' sets Completely to 1 on the single OSTD row.
        Assert.False(os.EditOutstanding_Import(Invoice("OSTD", "OSTI9", 1)))
        Assert.True(os.EditOutstanding_Import(Invoice("OSTD", "OSTI1", 1)))
        Assert.Equal(1, CInt(Scalar("SELECT Completely FROM Outstanding WHERE CustNo = 'OSTD'")))
    End Sub
End Class
