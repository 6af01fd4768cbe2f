''' <summary>
''' Outstanding invoices (L21) against MariaDB. Codes start with OS5.
''' </summary>
Public Class OutstandingTests
    Public Sub New()
        Connect()
    End Sub

    Private Shared Function Invoice(ByVal cust As String, ByVal inv As String, ByVal completely As Short) As Outstanding.OutstandingType
        Return New Outstanding.OutstandingType With {.CustNo = cust, .InvNumber = inv, .InvDate = "2024-03-0" & inv.Last(), .Balance = 500, .PayTotal = 0, .Completely = completely}
    End Function

    <Fact>
    Public Sub An_invoice_is_added_found_paid_and_removed()
        Exec("DELETE FROM Outstanding WHERE CustNo = 'OS5A'")
        Dim os As New Outstanding
        Dim rec As Outstanding.OutstandingType = Invoice("OS5A", "OS5I1", 0)
        Assert.Equal(1S, os.AddOutstanding(rec))
        Assert.True(os.IsExistOutstanding("OS5A", "OS5I1"))

        rec.PayTotal = 500
        rec.Completely = 1
        Assert.Equal(1S, os.EditOutstanding(rec))
        Dim row As DataRow = os.GetOutstandingByCustByInv("OS5A", "OS5I1").Tables("Outstanding").Rows(0)
        Assert.Equal(500.0, CDbl(row("PayTotal")))
        Assert.Equal(1, CInt(row("Completely")))

        Assert.Equal(1S, os.DeleteOutstandingByCustByInv("OS5A", "OS5I1"))
        Assert.False(os.IsExistOutstanding("OS5A", "OS5I1"))
    End Sub

    <Fact>
    Public Sub Outstanding_is_listed_by_customer_trip_group_status_and_salesman()
        Exec("DELETE FROM Outstanding WHERE CustNo LIKE 'OS5%'")
        Exec("DELETE FROM Customer WHERE CustNo LIKE 'OS5%'")
        Exec("INSERT INTO Customer(CustNo, CustName, GroupCode, RouteNo, OneTime) VALUES('OS5B', 'Shop B', 'OS5G', 'OS5R', 0), ('OS5C', 'Shop C', 'OS5H', 'OS5R2', 0)")
        Exec("DELETE FROM CustomerRoute WHERE RouteNo = 'OS5R'")
        Exec("INSERT INTO CustomerRoute(CustNo, RouteNo) VALUES('OS5B', 'OS5R')")
        Exec("DELETE FROM RouteInfo WHERE SalesNo = 'OS5S'")
        Exec("INSERT INTO RouteInfo(RouteNo, SalesNo) VALUES('OS5R', 'OS5S')")
        Dim os As New Outstanding
        os.AddOutstanding(Invoice("OS5B", "OS5I1", 0))
        os.AddOutstanding(Invoice("OS5B", "OS5I2", 1))
        os.AddOutstanding(Invoice("OS5C", "OS5I3", 0))

        Assert.Equal(2, os.GetOutstandingByCust("OS5B").Tables("Outstanding").Rows.Count)
        Assert.Equal(2, os.GetOutstandingByRoute("OS5R").Tables("Outstanding").Rows.Count)
        Dim t As DataTable = os.GetOutstandingByTripGroupByDate("OS5G", "2024-03-01", "2024-03-01").Tables("Outstanding")
        Assert.Equal("OS5I1", t.Rows.Cast(Of DataRow).Single()("InvNumber"))
        t = os.GetOutstandingByTripGroupByDateByStatus("OS5G", "2024-03-01", "2024-03-09", 1).Tables("Outstanding")
        Assert.Equal("OS5I2", t.Rows.Cast(Of DataRow).Single()("InvNumber"))

        ' The time filters read the date part of last_modified, stamped by MariaDB.
        Dim today As String = CStr(Scalar("SELECT LEFT(CURRENT_TIMESTAMP, 10)"))
        t = os.GetOutstandingBySalesByTime("OS5S", today, today).Tables("Outstanding")
        Assert.Equal({"OS5I1", "OS5I2"}, Col(t, "InvNumber"))
        Assert.Equal(3, os.GetOutstandingByTime(today, today).Tables("Outstanding").Select("CustNo LIKE 'OS5%'").Length)
        Assert.Equal(0, os.GetOutstandingByTime("2000-01-01", "2000-01-02").Tables("Outstanding").Select("CustNo LIKE 'OS5%'").Length)

        Assert.Equal(1S, os.EditCustNoOfOutstanding("OS5I3", "OS5C", "OS5B"))
        Assert.Equal(3S, os.DeleteOutstandingByCust("OS5B"))
    End Sub

    <Fact>
    Public Sub Import_of_an_invoice_reports_a_duplicate_through_ERR()
        Exec("DELETE FROM Outstanding WHERE CustNo = 'OS5D'")
        Dim os As New Outstanding
        os.ERR = ""
        Assert.True(os.AddOutstanding_Import(Invoice("OS5D", "OS5I1", 0)))
        Assert.False(os.AddOutstanding_Import(Invoice("OS5D", "OS5I1", 0)))
        Assert.Contains("Duplicate", os.ERR)
        os.ERR = ""
        Assert.False(os.EditOutstanding_Import(Invoice("OS5D", "OS5I9", 1)))
        Assert.True(os.EditOutstanding_Import(Invoice("OS5D", "OS5I1", 1)))
        Assert.Equal(1, CInt(Scalar("SELECT Completely FROM Outstanding WHERE CustNo = 'OS5D'")))
    End Sub
End Class
