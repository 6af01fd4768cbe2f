''' <summary>
''' The SmartGenerate program run as its start runs it: frmSmartGenerate in a message loop of its
''' own, with a DBConnect.ini beside the running exe, until it exits by itself.
''' </summary>
Public Class SmartGenerateTests
    Public Sub New()
        Connect()
    End Sub

    ''' <summary>Writes DBConnect.ini with the connection string encrypted as README says; "" leaves ConnStrDB empty.</summary>
    Private Shared Sub WriteIni(ByVal plain As String)
        Dim value As String = ""
        If plain <> "" Then
            Using aes As New Security.Cryptography.RijndaelManaged
                Dim data As Byte() = Text.Encoding.UTF8.GetBytes(plain)
                value = Convert.ToBase64String(aes.CreateEncryptor(SmartGenerateDATA_EndPeriod.Rijndael.Key, SmartGenerateDATA_EndPeriod.Rijndael.IV).TransformFinalBlock(data, 0, data.Length))
            End Using
        End If
        IO.File.WriteAllText(IO.Path.Combine(Windows.Forms.Application.StartupPath, "DBConnect.ini"), "[Connection]" & vbLf & "ConnStrDB=" & value & vbLf)
    End Sub

    ''' <summary>
    ''' Runs the form on an STA thread until Application.Exit ends its loop (at most 60 s), then opens
    ''' the shared connection again, which the form closes as it ends.
    ''' </summary>
    Private Shared Function RunProgram(ByVal plainConnStr As String) As SmartGenerateDATA_EndPeriod.frmSmartGenerate
        WriteIni(plainConnStr)
        Dim form As SmartGenerateDATA_EndPeriod.frmSmartGenerate = Nothing
        Dim loop_ As New Threading.Thread(Sub()
                                              form = New SmartGenerateDATA_EndPeriod.frmSmartGenerate
                                              Windows.Forms.Application.Run(form)
                                          End Sub)
        loop_.SetApartmentState(Threading.ApartmentState.STA)
        loop_.IsBackground = True
        loop_.Start()
        Dim ended As Boolean = loop_.Join(60000)
        LANRERO.ConnectionString = ConnStr
        Assert.True(New Database().Open_Connection())
        Assert.True(ended, "the program did not exit by itself")
        Return form
    End Function

    Private Shared Function LoginRows() As Integer
        Return CInt(Scalar("SELECT COUNT(*) FROM UserLog WHERE UserID = 'appadmin' AND CmdText = 'Connect Database'"))
    End Function

    ''' <summary>Posted invoices (TransacType 3, DocStatus P) of salesman S1 unless given: (doc, cust, date, net, "item:qty ...").</summary>
    Private Shared Sub AddInvoice(ByVal doc As String, ByVal cust As String, ByVal docDate As String, ByVal net As Double, ByVal lines As String, Optional ByVal sales As String = "S1", Optional ByVal status As String = "P")
        Exec("INSERT INTO Transac_Header(DocNo,TransacType,DocDate,SalesNo,CustNo,NetTotal,DocStatus) VALUES('" & doc & "','3','" & docDate & "','" & sales & "','" & cust & "'," & net & ",'" & status & "')")
        For Each line As String In lines.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim part As String() = line.Split(":"c)
            Exec("INSERT INTO Transac_Detail(DocNo,TransacType,ItemCode,IsFree,Qty,UnitCode) VALUES('" & doc & "','3','" & part(0) & "',0," & part(1) & ",'EA')")
        Next
    End Sub

    Private Shared Sub AddStockCount(ByVal countNo As String, ByVal cust As String, ByVal countDate As String, ByVal item As String, ByVal qty As Double)
        Exec("INSERT INTO CustStockHeader(CountNo,CustNo,CountDate) VALUES('" & countNo & "','" & cust & "','" & countDate & "')")
        Exec("INSERT INTO CustStockDetail(CountNo,ItemCode,Qty) VALUES('" & countNo & "','" & item & "'," & qty & ")")
    End Sub

    ''' <summary>Removes the rows of customers whose code starts with the prefix and adds the customers again.</summary>
    Private Shared Sub NewCustomers(ByVal prefix As String, ByVal ParamArray custs() As String)
        Exec("DELETE FROM Transac_Detail WHERE DocNo LIKE '" & prefix & "%'")
        Exec("DELETE FROM Transac_Header WHERE DocNo LIKE '" & prefix & "%'")
        Exec("DELETE FROM CustStockDetail WHERE CountNo LIKE '" & prefix & "%'")
        Exec("DELETE FROM CustStockHeader WHERE CountNo LIKE '" & prefix & "%'")
        Exec("DELETE FROM Customer WHERE CustNo LIKE '" & prefix & "%'")
        For Each cust As String In custs
            Exec("INSERT INTO Customer(CustNo,AvgItem,AvgSale) VALUES('" & cust.Replace("'", "''") & "',9,9)")
        Next
    End Sub

    Private Shared Function History(ByVal cust As String) As String()
        Return Query("SELECT CONCAT(DocDate,' ',ItemCode,' ',COALESCE(OrderQty,'-'),' ',COALESCE(StockQty,'-')) FROM OrderHistory WHERE CustNo = '" & cust & "' ORDER BY DocDate, ItemCode").
            Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

    Private Shared Function Averages(ByVal cust As String) As String
        Dim row As DataRow = Query("SELECT AvgItem, AvgSale FROM Customer WHERE CustNo = '" & cust & "'").Rows(0)
        Return CInt(row("AvgItem")) & " " & CDbl(row("AvgSale"))
    End Function

    <Fact>
    Public Sub The_program_reads_DBConnect_ini_connects_and_logs_appadmin_in()
        Exec("DELETE FROM UserLog WHERE UserID = 'appadmin'")
        LANRERO.DB_DRIVER = ""
        Dim driver As String
        Try
            RunProgram(ConnStr)
        Finally
            driver = LANRERO.DB_DRIVER
            LANRERO.DB_DRIVER = "MySQL ODBC"
        End Try
        Assert.Equal("MySQL ODBC", driver)
        Assert.Equal(1, LoginRows())
    End Sub

    <Fact>
    Public Sub With_ConnStrDB_empty_the_program_ends_without_connecting()
        Exec("DELETE FROM UserLog WHERE UserID = 'appadmin'")
        LANRERO.ConnectionString = ""
        Dialogs.Shown()
        RunProgram("")
        Assert.Equal({"Open_Connection"}, Dialogs.Shown())
        Assert.Equal(0, LoginRows())
    End Sub

    <Fact>
    Public Sub The_program_rebuilds_the_call_card()
        Exec("INSERT INTO OrderHistory(CustNo,ItemCode) VALUES('SGP-old','X')")
        NewCustomers("SGP", "SGP1", "SGP2")
        AddInvoice("SGP-I1", "SGP1", "2026/03/01", 100, "A:2 B:1")
        AddInvoice("SGP-I2", "SGP1", "2026/03/08", 300, "A:4")
        AddInvoice("SGP-I3", "SGP1", "2026/03/09", 900, "C:9", status:="N")
        ' A visit with a zero total holds no items and is not counted as one.
        AddInvoice("SGP-I0", "SGP1", "2026/02/20", 0, "")
        AddStockCount("SGP-K1", "SGP1", "2026/03/08", "A", 7)
        Assert.Matches("^CallCard:\r\n Started=.+  Finshed=.+\r\n$", RunProgram(ConnStr).lblFinshed.Text)
        Assert.Equal({"2026/03/01 A 2 -", "2026/03/01 B 1 -", "2026/03/08 A 4 7"}, History("SGP1"))
        Assert.Empty(History("SGP-old"))
        Assert.Equal("1 200", Averages("SGP1"))
        Assert.Equal("0 0", Averages("SGP2"))
    End Sub

    <Fact>
    Public Sub CallCard_counts_the_first_4_dates_of_each_customer_and_divides_lines_by_visits()
        ' A quote in a customer code must not stop the run.
        NewCustomers("SGR", "SGR'0", "SGR1", "SGR2")
        ' SGR1: five dates, newest first; the oldest is left out. The 4th date has two salesmen.
        AddInvoice("SGR-A5", "SGR1", "2026/04/05", 100, "A:1 B:1 C:1")
        AddInvoice("SGR-A4", "SGR1", "2026/04/04", 100, "A:1 B:1")
        AddInvoice("SGR-A3", "SGR1", "2026/04/03", 100, "A:1")
        AddInvoice("SGR-A2", "SGR1", "2026/04/02", 50, "A:1")
        AddInvoice("SGR-A2b", "SGR1", "2026/04/02", 51, "B:2 C:1", sales:="S2")
        AddInvoice("SGR-A1", "SGR1", "2026/04/01", 999, "D:1")
        ' SGR2 starts on the date SGR1 ended on; its count of dates starts again.
        AddInvoice("SGR-B5", "SGR2", "2026/04/02", 40, "A:1 B:1")
        AddInvoice("SGR-B4", "SGR2", "2026/03/30", 40, "A:1")
        AddInvoice("SGR-B3", "SGR2", "2026/03/29", 40, "A:1")
        AddInvoice("SGR-B2", "SGR2", "2026/03/28", 40, "A:1")
        AddInvoice("SGR-B1", "SGR2", "2026/03/27", 40, "Z:1")
        ' A counted item that no invoice line of the date holds becomes a history row of its own,
        ' once, also on a date with two salesmen.
        AddStockCount("SGR-K1", "SGR2", "2026/04/02", "E", 5)
        AddStockCount("SGR-K2", "SGR1", "2026/04/02", "E", 3)
        RunProgram(ConnStr)
        Assert.DoesNotContain(History("SGR1"), Function(h) h.StartsWith("2026/04/01"))
        Assert.Equal({"2026/04/02 A 1 -", "2026/04/02 B 2 -", "2026/04/02 C 1 -", "2026/04/02 E - 3"}, History("SGR1").Where(Function(h) h.StartsWith("2026/04/02")))
        ' 10 lines, E among them, over 5 visits (a visit is a salesman's date): 10 \ 5 = 2 lines,
        ' 401 / 5 = 80.2
        Assert.Equal("2 80.2", Averages("SGR1"))
        Assert.DoesNotContain(History("SGR2"), Function(h) h.Contains(" Z "))
        Assert.Contains("2026/04/02 E - 5", History("SGR2"))
        ' 6 lines, the counted E among them, over 4 visits: 6 \ 4 = 1
        Assert.Equal("1 40", Averages("SGR2"))
    End Sub
End Class
