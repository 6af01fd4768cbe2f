''' <summary>
''' The call card's data: reads customers, posted invoices (TransacType '3', DocStatus 'P') and
''' customer stock counts, and writes the order history and each customer's averages.
''' </summary>
Public Class GenerateData
    Inherits ParameterDatabase

    Private Const PostedInvoice As String = " H.TransacType = '3' AND H.DocStatus = 'P'"

    ''' <summary>Table dtCust: CustNo of every customer.</summary>
    Public Sub GetCustomer(ByRef ds As DataSet)
        Fill_DataSet(ds, "SELECT CustNo FROM Customer ORDER BY CustNo", "dtCust")
    End Sub

    ''' <summary>
    ''' Table dtDate: one row per customer, salesman and invoice date of posted invoices, with the
    ''' sum of their NetTotal; each customer's newest dates first. Missing codes and totals read as
    ''' "" and 0, since CallCard quotes and compares them.
    ''' </summary>
    Public Sub GetDocDate(ByRef ds As DataSet)
        Fill_DataSet(ds, "SELECT H.CustNo, COALESCE(H.SalesNo,'') AS SalesNo, COALESCE(H.DocDate,'') AS InvDate, COALESCE(SUM(H.NetTotal),0) AS SumNetTotal" &
                     " FROM Transac_Header H WHERE" & PostedInvoice &
                     " GROUP BY H.CustNo, H.SalesNo, H.DocDate ORDER BY H.CustNo, H.DocDate DESC, H.SalesNo", "dtDate")
    End Sub

    ''' <summary>Table dtItem: the sold (not free) lines of posted invoices.</summary>
    Public Sub GetItem(ByRef ds As DataSet)
        Fill_DataSet(ds, "SELECT H.SalesNo, H.CustNo, H.DocDate, D.ItemCode, D.UnitCode, D.Qty" &
                     " FROM Transac_Detail D INNER JOIN Transac_Header H ON D.DocNo = H.DocNo AND D.TransacType = H.TransacType" &
                     " WHERE" & PostedInvoice & " AND D.IsFree = 0 ORDER BY H.CustNo, H.DocDate, D.ItemCode", "dtItem")
    End Sub

    ''' <summary>Table dtStock: the lines of the customers' stock counts.</summary>
    Public Sub GetStock(ByRef ds As DataSet)
        Fill_DataSet(ds, "SELECT H.CustNo, H.CountDate, D.ItemCode, D.Qty" &
                     " FROM CustStockDetail D INNER JOIN CustStockHeader H ON D.CountNo = H.CountNo" &
                     " ORDER BY H.CustNo, H.CountDate, D.ItemCode", "dtStock")
    End Sub

    Public Function DeleteOrderHistory() As Integer
        Return Execute("DELETE FROM OrderHistory")
    End Function

    Public Function DeleteOrderHistory_del() As Integer
        Return Execute("DELETE FROM OrderHistory_del")
    End Function

    ''' <summary>Adds a history row for an invoice line of dtItem.</summary>
    Public Function AddOrderHistory(ByVal row As DataRowView) As Integer
        Return Execute("INSERT INTO OrderHistory(CustNo, SalesNo, DocDate, ItemCode, UnitCode, OrderQty) VALUES(?,?,?,?,?,?)",
                       row("CustNo"), row("SalesNo"), row("DocDate"), row("ItemCode"), row("UnitCode"), row("Qty"))
    End Function

    ''' <summary>
    ''' Puts the counted quantity of a dtStock line on the history rows of the same customer, date
    ''' and item. Returns the rows that match (the connection's option 2 counts matched rows, also
    ''' those that already hold that count).
    ''' </summary>
    Public Function UpdateOrderHistory(ByVal row As DataRowView) As Integer
        Return Execute("UPDATE OrderHistory SET StockQty = ? WHERE CustNo = ? AND DocDate = ? AND ItemCode = ?",
                       row("Qty"), row("CustNo"), row("CountDate"), row("ItemCode"))
    End Function

    ''' <summary>Adds a history row for a dtStock line that matched no invoice line.</summary>
    Public Function AddOrderHistory_Stock(ByVal row As DataRowView) As Integer
        Return Execute("INSERT INTO OrderHistory(CustNo, DocDate, ItemCode, StockQty) VALUES(?,?,?,?)",
                       row("CustNo"), row("CountDate"), row("ItemCode"), row("Qty"))
    End Function

    ''' <summary>Writes the customer's average lines per visit (AvgItem) and sales per visit (AvgSale).</summary>
    Public Function UpateCustomer(ByVal SumDoc As Short, ByVal SumPrice As Double, ByVal CustNo As String) As Integer
        Return Execute("UPDATE Customer SET AvgItem = ?, AvgSale = ? WHERE CustNo = ?", SumDoc, SumPrice, CustNo)
    End Function
End Class
