''' <summary>
''' Customers, customer addresses and the dummy customer, run through the classes'
''' calls against MariaDB. Every code used here starts with CST and is cleared by the test using it.
''' </summary>
Public Class CustomerTests
    ''' <summary>
    ''' xUnit creates a fresh CustomerTests for each [Fact], so every test connects first. The tests
    ''' share only database rows, which is why each one clears its own CST codes before use.
    ''' </summary>
    Public Sub New()
        Connect()
    End Sub

    ''' <summary>
    ''' Removes leftover Customer and CustomerPromotion rows for the number and returns a full
    ''' record that points at fixed CST group, shop type, province, amphur, company and branch
    ''' codes. This lets a test add the same number again on every run.
    ''' </summary>
    Private Shared Function NewCustomer(ByVal no As String) As Customer.CustomerType
        Exec("DELETE FROM Customer WHERE CustNo = '" & no & "'")
        Exec("DELETE FROM CustomerPromotion WHERE CustNo = '" & no & "'")
        ' The figures Term 30, Limit 5000 and Balance 120.5 are the ones later reads check.
        ' Latitude and Longtitude are text, and Longtitude is spelt as the column is in the
        ' queries.
        Return New Customer.CustomerType With {.CustNo = no, .CustName = "Shop " & no, .GroupCode = "CSTG",
            .ShopTypeCode = "CSTS", .ProvCode = "CSTP", .AmphurCode = "CSTA", .Status = "1", .PayType = "CR",
            .Term = 30, .Limit = 5000, .Balance = 120.5, .CompanyID = "CSTC", .BranchCode = "CSTB",
            .Latitude = "13.75", .Longtitude = "100.5"}
    End Function

    <Fact>
    Public Sub A_customer_is_added_read_back_by_number_and_edited()
        ' The province is seeded so that the read by number can return its description for CSTP.
        Exec("DELETE FROM Province WHERE ProvCode = 'CSTP'")
        Exec("INSERT INTO Province(ProvCode, ProvDesc) VALUES('CSTP', 'Province five')")
        Dim rec As Customer.CustomerType = NewCustomer("CSTADD")
        Dim cust As New Customer
        ' AddCustomer returns a Short, and 1S marks success, as it also does for EditCustomer and
        ' DeleteCustomer below.
        Assert.Equal(1S, cust.AddCustomer(rec))

        ' The number is passed with a trailing space and must still find CSTADD, so a trailing
        ' blank in the key is expected not to stop the match.
        Dim row As DataRow = cust.GetCustomerByCustNo("CSTADD ").Tables("Customer").Rows(0)
        Assert.Equal("Shop CSTADD", row("CustName"))
        ' ProvDesc is not a field of CustomerType, so this read is expected to join the Province
        ' row of the customer's ProvCode.
        Assert.Equal("Province five", row("ProvDesc"))
        ' CDbl and CInt keep the check independent of the numeric column types the driver hands
        ' back.
        Assert.Equal(5000.0, CDbl(row("Limit")))
        Assert.Equal(30, CInt(row("Term")))

        rec.CustName = "Renamed"
        rec.Limit = 750
        Assert.Equal(1S, cust.EditCustomer(rec))
        ' Reading straight from the table checks the edit as it is stored. Limit is backquoted
        ' because LIMIT is a MySQL keyword.
        row = Query("SELECT CustName, `Limit` FROM Customer WHERE CustNo = 'CSTADD'").Rows(0)
        Assert.Equal("Renamed", row("CustName"))
        Assert.Equal(750.0, CDbl(row("Limit")))
        ' Deleting and then checking existence leaves no CSTADD row behind for the next run.
        Assert.Equal(1S, cust.DeleteCustomer("CSTADD"))
        Assert.False(cust.ExistCustomer("CSTADD"))
    End Sub

    <Fact>
    Public Sub Lookups_read_name_credit_and_price_list_of_one_customer()
        Dim rec As Customer.CustomerType = NewCustomer("CSTLK")
        Dim cust As New Customer
        Dialogs.Shown()
        cust.AddCustomer(rec)
        Assert.Equal("Shop CSTLK", cust.GetCustomerName("CSTLK"))
        ' The stored Term of 30 is expected back as the Short 30S.
        Assert.Equal(30S, cust.GetCreditTerm("CSTLK"))
        Assert.Equal("CR", cust.GetPayType("CSTLK"))
        Assert.True(cust.IsExistCustomer("CSTLK"))
        Assert.False(cust.Exist_Customer("CSTNONE"))
        Assert.True(CBool(cust.UpdateCustomer_CreditBalance("CSTLK", 1234.567891)))
        ' 1234.567891 is expected back at four decimals: the fifth decimal, 8, rounds 1234.5678 up
        ' to 1234.5679.
        Assert.Equal(1234.5679, cust.GetBalanceCredit("CSTLK"))

        ' The route link is rebuilt on every run so the lookup by route finds exactly the
        ' CSTLK–CSTR pairing.
        Exec("DELETE FROM CustomerRoute WHERE CustNo = 'CSTLK'")
        Exec("INSERT INTO CustomerRoute(CustNo, RouteNo) VALUES('CSTLK', 'CSTR')")
        Assert.Equal("Shop CSTLK", cust.GetCustomerNameByCustNoByRoute("CSTLK", "CSTR"))
        ' A route the customer is not on is expected to give empty text, not Nothing or an error.
        Assert.Equal("", cust.GetCustomerNameByCustNoByRoute("CSTLK", "CSTX"))

        ' The lookup's PriceListNo column is the DiscSeq of the customer's 'PRL' row.
        Exec("INSERT INTO CustomerPromotion(CustNo, DiscSeq, PriceListNo, DiscPromByItem1) VALUES('CSTLK', 'SEQ5', 'PL5', 'PRL')")
        ' The lookup is asked for group CSTG and returns a DataTable, and the CSTLK row is picked
        ' out of it by Select.
        Dim found As DataRow = cust.GetCustomerLookup("CSTG").Select("CustNo = 'CSTLK'")(0)
        Assert.Equal("SEQ5", found("PriceListNo"))
        ' Unlike the lookup's PriceListNo column, GetPriceListNo returns the PriceListNo value PL5
        ' of the same PRL row.
        Assert.Equal("PL5", cust.GetPriceListNo("CSTLK"))
        Assert.Equal(0, Dialogs.Shown().Count)
    End Sub

    <Fact>
    Public Sub Export_flag_is_set_once_and_an_edit_clears_it()
        Dim rec As Customer.CustomerType = NewCustomer("CSTEX")
        Dim cust As New Customer
        cust.AddCustomer(rec)
        Dim ds As New DataSet
        ' A freshly added customer is expected to appear exactly once among the rows selected for
        ' export.
        Assert.True(cust.Select_Customer_Export(ds, True))
        Assert.Single(ds.Tables("Customer").Select("CustNo = 'CSTEX'"))

        ' Export runs twice with a known past date forced in between, so any overwrite by the
        ' second run would show up.
        Assert.True(cust.Export_Customer("CSTEX"))
        Exec("UPDATE Customer SET ExportedDate = '2020-01-02 03:04:05' WHERE CustNo = 'CSTEX'")
        Assert.True(cust.Export_Customer("CSTEX"))
        Dim row As DataRow = Query("SELECT Exported, ExportedDate FROM Customer WHERE CustNo = 'CSTEX'").Rows(0)
        Assert.Equal(1, CInt(row("Exported")))
        ' The stored 2020 timestamp survives the second export, so ExportedDate is expected to be
        ' written once, and Exported stays 1.
        Assert.Equal(New Date(2020, 1, 2, 3, 4, 5), CDate(row("ExportedDate")))
        ds = New DataSet
        cust.Select_Customer_Export(ds, True)
        ' Once exported, the customer is expected to drop out of the export selection.
        Assert.Empty(ds.Tables("Customer").Select("CustNo = 'CSTEX'"))

        ' An edit puts Exported back to 0 and ExportedDate to NULL, so the customer is offered for
        ' export again.
        cust.EditCustomer(rec)
        row = Query("SELECT Exported, ExportedDate FROM Customer WHERE CustNo = 'CSTEX'").Rows(0)
        Assert.Equal(0, CInt(row("Exported")))
        Assert.True(IsDBNull(row("ExportedDate")))
    End Sub

    <Fact>
    Public Sub Import_calls_report_failures_through_ERR_and_keep_stored_GPS()
        Dim rec As Customer.CustomerType = NewCustomer("CSTIM")
        Dim cust As New Customer
        ' ERR is cleared before each group of import calls so that each check sees only the
        ' message those calls leave.
        cust.ERR = ""
        Assert.True(cust.AddCustomer_Import(rec))
        ' A second add of the same number is expected to return False rather than throw, with the
        ' duplicate-key text in ERR.
        Assert.False(cust.AddCustomer_Import(rec))
        Assert.Contains("Duplicate", cust.ERR)

        ' An import row without coordinates keeps the stored ones.
        cust.ERR = ""
        ' A blank Latitude and a Nothing Longtitude both count as missing, so the edit keeps the
        ' stored 13.75.
        rec.Latitude = " "
        rec.Longtitude = Nothing
        rec.CustName = "Imported"
        Assert.True(cust.EditCustomer_Import(rec))
        Assert.Equal("", cust.ERR)
        Dim row As DataRow = Query("SELECT CustName, Latitude, Longtitude FROM Customer WHERE CustNo = 'CSTIM'").Rows(0)
        Assert.Equal("Imported", row("CustName"))
        Assert.Equal("13.75", row("Latitude"))

        rec.Latitude = "14.1"
        rec.Longtitude = "101.2"
        ' The GPS update writes the coordinates that the edit above left alone when they were
        ' blank.
        Assert.True(cust.UpdateCustomerGPS_Import(rec))
        Assert.Equal("101.2", Scalar("SELECT Longtitude FROM Customer WHERE CustNo = 'CSTIM'"))
        rec.Balance = 99
        Assert.True(cust.EditCustomerCredit_Import(rec))
        Assert.Equal(99.0, CDbl(Scalar("SELECT Balance FROM Customer WHERE CustNo = 'CSTIM'")))

        rec.CustNo = "CSTIM2"
        ' CSTIM2 is removed first because the GPS save creates it. The delete that returns True
        ' later confirms the row was made.
        cust.DeleteCustomer_Import("CSTIM2")
        Assert.True(cust.SaveCustomerGPS_Import(rec))
        ' A credit update for a number with no row is expected to return False, so an update that
        ' matches nothing counts as a failure.
        Assert.False(cust.EditCustomerCredit_Import(New Customer.CustomerType With {.CustNo = "CSTNONE", .Balance = 1}))
        Assert.True(cust.DeleteCustomer_Import("CSTIM2"))
        Assert.False(cust.ExistCustomer("CSTIM2"))
    End Sub

    <Fact>
    Public Sub A_one_time_customer_is_told_apart_and_its_document_address_is_kept()
        Dim rec As Customer.CustomerType = NewCustomer("CSTOT")
        rec.OneTime = 1
        Dim cust As New Customer
        ' The record carries OneTime = 1, and both one-time existence checks then find it.
        Assert.True(cust.Save_Customer_OneTime(rec))
        Assert.True(cust.Exist_Customer_OneTime("CSTOT"))
        Assert.True(cust.Exist_OneTime("CSTOT"))
        ' Columns the one-time insert leaves out take their defaults.
        Assert.Equal(0, CInt(Scalar("SELECT Term FROM Customer WHERE CustNo = 'CSTOT'")))
        ' A customer added without OneTime fails the one-time check but passes the general one, so
        ' the two are told apart by the OneTime value.
        cust.AddCustomer(NewCustomer("CSTREG"))
        Assert.False(cust.Exist_Customer_OneTime("CSTREG"))
        Assert.True(cust.Exist_Customer("CSTREG"))

        Exec("DELETE FROM CustOneTime WHERE SalesNo = 'CSTS1'")
        ' CustOneTime rows are keyed by sales number and document number, not by customer number.
        Exec("INSERT INTO CustOneTime(SalesNo, DocNo, CustName, NewOneTime) VALUES('CSTS1', 'CSTD1', 'Walk-in', 1)")
        Assert.Equal("Walk-in", cust.GetCustomerName_OneTime("CSTS1", "CSTD1"))
        Dim addr As New CustomerAddress
        ' The row was seeded with only CustName, and the update is expected to fill in the
        ' address, phone and TaxID on that same SalesNo/DocNo row.
        Assert.True(addr.UpdateCustomerAddress_OneTime(New CustomerAddress.AddrType With {.SalesNo = "CSTS1", .DocNo = "CSTD1",
            .CustName = "Walk-in Ltd", .Addr1 = "1 Road", .Phone = "0800", .TaxID = "T5"}))
        ' IsRecord tells whether a row was found, and the absent case is checked the same way
        ' further down.
        Dim back As CustomerAddress.AddrType = addr.GetCustomerAddress_OneTime("CSTS1", "CSTD1")
        Assert.True(back.IsRecord)
        Assert.Equal("Walk-in Ltd", back.CustName)
        Assert.Equal("0800", back.Phone)
        Dim ds As New DataSet
        ' Select_OneTime fills the DataSet it is given, and its first table holds the TaxID
        ' written by the address update.
        cust.Select_OneTime(ds, "CSTS1", "CSTD1")
        Assert.Equal("T5", ds.Tables(0).Rows(0)("TaxID"))
    End Sub

    <Fact>
    Public Sub Price_list_promotion_is_kept_per_customer_and_list()
        Dim cust As New Customer
        cust.AddCustomer(NewCustomer("CSTPR"))
        ' Before any save, the customer is expected to have no price-list promotion row.
        Assert.False(cust.IsExistCustomerPromotion_IN_PriceList("CSTPR"))
        Assert.True(cust.SaveCustomerPromotion_PriceList("CSTPR", "CSTPL1"))
        Assert.True(cust.IsExistCustomerPromotion_IN_PriceList("CSTPR"))
        ' The update points the customer's price-list row from CSTPL1 to CSTPL2.
        Assert.True(cust.UpdateCustomerPromotion_PriceList("CSTPR", "CSTPL2"))

        Dim prom As Customer.CustomerPromotion = cust.GetCustomerPromotion("CSTPR")
        Assert.True(prom.IsRecord)
        Assert.Equal("CSTPL2", prom.PriceListNo)
        ' The price-list save stores DiscSeq as PriceList. The PRL query after the import update
        ' expects this same value.
        Assert.Equal("PriceList", prom.DiscSeq)
        ' Asking for type BLL finds nothing, since so far the customer has only its price-list
        ' row.
        Assert.False(cust.GetCustomerPromotion("CSTPR", "BLL").IsRecord)
        Dim ds As DataSet = cust.Select_CustomerPriceList(New DataSet, "CSTPL2")
        Assert.Single(ds.Tables(0).Select("CustNo = 'CSTPR'"))

        ' A bill discount row of the same customer is not touched by the price-list delete.
        prom.DiscSeq = "CSTBD"
        prom.DiscItem1 = "BLL"
        ' This adds a second promotion row, type BLL with DiscSeq CSTBD, beside the PRL row.
        Assert.True(cust.SaveCustomerPromotion(prom))
        ' The import's update keeps to the row of its own type too.
        prom.DiscSeq = "CSTBE"
        Assert.True(cust.UpdateCustomerPromotion_Import(prom))
        ' The PRL row still holds PriceList, so the import update changed only the BLL row's
        ' DiscSeq to CSTBE.
        Assert.Equal("PriceList", Scalar("SELECT DiscSeq FROM CustomerPromotion WHERE CustNo = 'CSTPR' AND DiscPromByItem1 = 'PRL'"))
        Assert.True(cust.DeleteCustomer_PriceList("CSTPR"))
        Assert.Equal("", cust.GetPriceListNo("CSTPR"))
        ' After the price-list delete, no price list is found, while the BLL row's CSTBE remains
        ' as the customer's DiscSeq.
        Assert.Equal("CSTBE", cust.GetDiscSeq("CSTPR"))
    End Sub

    <Fact>
    Public Sub Promotions_of_a_customer_list_only_approved_headers()
        Exec("DELETE FROM PromHeader WHERE PromNo LIKE 'CST%'")
        Exec("INSERT INTO PromHeader(PromType, PromNo, PromDesc, Ordering, Approved) VALUES('P', 'CSTN1', 'Approved', 1, 1), ('P', 'CSTN2', 'Draft', 2, 0)")
        Dim cust As New Customer
        ' Clears earlier promotion links of CSTCP so the saves below start from none.
        cust.Delete_CustPromotion("CSTCP")
        For Each no As String In {"CSTN1", "CSTN2"}
            Assert.True(cust.Save_CustPromotion(New Customer.CustPromotion With {.CustNo = "CSTCP", .PromType = "P", .PromNo = no, .CreatedDate = "01/01/2024", .Priority = 1}))
        Next
        ' IsRecord = True makes the same CSTN1 key save as an existing row, so its CreatedDate and
        ' Priority are replaced instead of a second row being added.
        Assert.True(cust.Save_CustPromotion(New Customer.CustPromotion With {.IsRecord = True, .CustNo = "CSTCP", .PromType = "P", .PromNo = "CSTN1", .CreatedDate = "02/01/2024", .Priority = 2}))
        Dim ds As DataSet = cust.Select_CustPromotion(New DataSet, "CSTCP")
        Dim rows As DataRow() = ds.Tables(0).Select()
        ' Only CSTN1 comes back: CSTN2's header has Approved 0, and the resave left a single CSTN1
        ' row.
        Assert.Single(rows)
        Assert.Equal("CSTN1", rows(0)("PromNo"))
        Assert.Equal("02/01/2024", rows(0)("CreatedDate"))
        ' The unapproved CSTN2 link still exists, so approval is applied in the listing rather
        ' than when saving.
        Assert.True(cust.Exist_CustPromotion_By_Promotion("P", "CSTN2"))
        Assert.True(cust.Delete_CustPromotion_ByPromotion("P", "CSTN2"))
        Assert.False(cust.Exist_CustPromotion_By_Promotion("P", "CSTN2"))
    End Sub

    <Fact>
    Public Sub Customer_filters_limit_rows_to_the_login_branches_and_sales()
        Exec("DELETE FROM EmpOfBranch WHERE EmpCode = 'CSTE'")
        Exec("INSERT INTO EmpOfBranch(EmpCode, BranchCode) VALUES('CSTE', 'CSTB')")
        Exec("DELETE FROM Employee WHERE EmpCode IN ('CSTE', 'CSTE2')")
        ' CSTE works at branch CSTB and manages CSTE2. The sales filter should therefore reach
        ' documents of CSTE2, but not those of CSTX.
        Exec("INSERT INTO Employee(EmpCode, ManagerNo) VALUES('CSTE', ''), ('CSTE2', 'CSTE')")
        Exec("DELETE FROM CustOneTime WHERE SalesNo IN ('CSTE2', 'CSTX')")
        Exec("INSERT INTO CustOneTime(SalesNo, DocNo) VALUES('CSTE2', 'CSTF1'), ('CSTX', 'CSTF2')")
        Dim cust As New Customer
        cust.AddCustomer(NewCustomer("CSTF"))
        Dim other As Customer.CustomerType = NewCustomer("CSTF2")
        ' A second customer at another branch gives the branch filter a row to leave out.
        other.BranchCode = "CSTOTHER"
        cust.AddCustomer(other)
        Dialogs.Shown()
        ' Login_Account is shared module state. It is saved here and restored in the Finally so
        ' later tests keep the original login.
        Dim saved As UserAccount.UserAccountRecord = mDeclaration.Login_Account
        Try
            mDeclaration.Login_Account = New UserAccount.UserAccountRecord With {.UserID = "cu5", .GroupID = "Sales", .EmpCode = "CSTE"}
            ' The test appends AND straight after the returned text, so with True the text already
            ' ends in a condition. Only CSTF, at the login's branch CSTB, is expected.
            Dim t As DataTable = Query(cust.Filter_Security_Branch1("SELECT CustNo FROM Customer", True) & " AND CustNo LIKE 'CSTF%'")
            Assert.Equal({"CSTF"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
            ' Here the query already has its own WHERE and False is passed. Only CSTF1 is
            ' expected, the document of CSTE2, whom CSTE manages.
            t = Query(cust.Filter_Security_Sales("SELECT DocNo FROM CustOneTime WHERE DocNo LIKE 'CSTF%'", False))
            Assert.Equal({"CSTF1"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())

            ' A login without an employee code gets no condition, and no bare WHERE.
            mDeclaration.Login_Account.EmpCode = ""
            Assert.Equal("SELECT CustNo FROM Customer", cust.Filter_Security_Branch1("SELECT CustNo FROM Customer", True))
            Assert.Equal("SELECT DocNo FROM CustOneTime", cust.Filter_Security_Sales("SELECT DocNo FROM CustOneTime", True))
            ' A group of Admin padded with spaces is expected to lift the branch condition, so the
            ' padding must not stop it being recognised.
            mDeclaration.Login_Account.GroupID = " Admin "
            Assert.Equal("SELECT CustNo FROM Customer", cust.Filter_Security_Branch1("SELECT CustNo FROM Customer", True))
        Finally
            mDeclaration.Login_Account = saved
        End Try
        Assert.Equal(0, Dialogs.Shown().Count)
    End Sub

    <Fact>
    Public Sub Customer_addresses_are_saved_read_changed_and_removed()
        Exec("DELETE FROM CustomerAddress WHERE CustNo = 'CSTAD'")
        Dim addr As New CustomerAddress
        Dim rec As New CustomerAddress.AddrType With {.CustNo = "CSTAD", .BranchNo = "01", .BranchName = "Head", .Addr1 = "9 Moo 1", .ProvCode = "CSTP", .Postcode = "10110", .Phone = "021"}
        ' The CSTAD/01 address is saved and then updated under the same customer and branch key.
        Assert.True(addr.SaveCustomerAddress(rec))
        rec.BranchName = "Head office"
        Assert.True(addr.UpdateCustomerAddress(rec))
        Dim back As CustomerAddress.AddrType = addr.GetCustomerAddress("CSTAD", "01")
        Assert.True(back.IsRecord)
        Assert.Equal("Head office", back.BranchName)
        Assert.Equal("10110", back.Postcode)
        Assert.Single(addr.SelectCustomerAddress(New DataSet, "CSTAD").Tables(0).Rows)
        ' The delete's result is not checked. The IsRecord of False that follows is what shows the
        ' row is gone.
        addr.DeleteCustomerAddress("CSTAD", "01")
        Assert.False(addr.GetCustomerAddress("CSTAD", "01").IsRecord)
    End Sub

    <Fact>
    Public Sub Dummy_customer_documents_move_to_the_real_customer_once()
        Exec("DELETE FROM Transac_Header WHERE DocNo = 'CSTINV'")
        ' Both the invoice header and the order header start out under CSTDUMMY.
        Exec("INSERT INTO Transac_Header(DocNo, TransacType, CustNo) VALUES('CSTINV', '3', 'CSTDUMMY')")
        Exec("DELETE FROM OrderHeader WHERE OrderNo = 'CSTORD'")
        Exec("INSERT INTO OrderHeader(OrderNo, CustNo) VALUES('CSTORD', 'CSTDUMMY')")
        Dim dummy As New DummyCustomer
        Dim rec As New DummyCustomer.DummyCustomerType With {.DocNo = "CSTINV", .DummyCustNo = "CSTDUMMY", .NewCustNo = "CSTREAL"}
        Assert.True(dummy.Update_DummyCustomer_Invoice_Transactoin(rec))
        ' Once the first move has applied, a second move of the same document is expected to
        ' return False.
        Assert.False(dummy.Update_DummyCustomer_Invoice_Transactoin(rec))
        Assert.Equal("CSTREAL", Scalar("SELECT CustNo FROM Transac_Header WHERE DocNo = 'CSTINV'"))
        rec.DocNo = "CSTORD"
        ' The same record moves an OrderHeader row, found by OrderNo, for the order variant.
        Assert.True(dummy.Update_DummyCustomer_OB_Transactoin(rec))
        Assert.Equal("CSTREAL", Scalar("SELECT CustNo FROM OrderHeader WHERE OrderNo = 'CSTORD'"))
    End Sub

    <Fact>
    Public Sub Customer_reads_by_name_group_route_and_one_time_carry_the_credit_limit()
        Dim rec As Customer.CustomerType = NewCustomer("CSTLM")
        ' A distinct group, a distinct shop type and OneTime 1 let the trip-group, shop-type and
        ' one-time reads below single out this customer.
        rec.GroupCode = "CSTLG" : rec.ShopTypeCode = "CSTLS" : rec.OneTime = 1
        Dim cust As New Customer
        cust.AddCustomer(rec)
        ' Route, sales, shop type and trip group rows are seeded for the reads to join on. CSTLR
        ' ties the customer to salesperson CSTLSALES.
        Exec("UPDATE Customer SET RouteNo = 'CSTLR' WHERE CustNo = 'CSTLM'", "DELETE FROM CustomerRoute WHERE CustNo = 'CSTLM'",
            "INSERT INTO CustomerRoute(CustNo, RouteNo) VALUES('CSTLM', 'CSTLR')", "DELETE FROM RouteInfo WHERE RouteNo = 'CSTLR'",
            "INSERT INTO RouteInfo(RouteNo, SalesNo) VALUES('CSTLR', 'CSTLSALES')", "DELETE FROM ShopType WHERE ShopTypeCode = 'CSTLS'",
            "INSERT INTO ShopType(ShopTypeCode) VALUES('CSTLS')", "DELETE FROM TripGroup WHERE GroupCode = 'CSTLG'", "INSERT INTO TripGroup(GroupCode) VALUES('CSTLG')")
        Dialogs.Shown()
        ' Every read must return CSTLM with its Limit column, including the list-view select given
        ' ' #1ALL' for both shop type and trip group.
        For Each t As DataTable In {cust.GetCustomerByCustName("Shop CSTLM").Tables(0), cust.GetCustomerByTripGroup("CSTLG"),
                                    cust.GetCustomerListByTripGroup_("CSTLG").Tables(0), cust.GetCustomerListByRouteNoByShopType("CSTLR", "CSTLS").Tables(0),
                                    cust.GetCustomerByRouteNoByShopType("CSTLR", "CSTLS").Tables(0), cust.GetCustomerByBetweenRouteNo("CSTLR", "CSTLR").Tables(0),
                                    cust.GetCustomerAll().Tables(0), cust.Select_Customer_ListView_ByShopTypeByTripGroup(New DataSet, " #1ALL", " #1ALL").Tables(0)}
            ' Single fails if CSTLM appears more than once, so no join may duplicate the customer
            ' row.
            Assert.Equal(5000.0, CDbl(t.Select("CustNo = 'CSTLM'").Single()("Limit")))
        Next
        ' The route's salesperson CSTLSALES leads back to the one-time customer on that route.
        Assert.Equal("CSTLM", cust.GetOneTimeCode("CSTLSALES"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    ''' <summary>Sets the two SystemConf switches of the printed address.</summary>
    Private Shared Sub PrintAddress(ByVal amphurProvince As String, ByVal prefix As String)
        ' Both rows are deleted before the insert, so each call leaves exactly one value per
        ' switch.
        Exec("DELETE FROM SystemConf WHERE PropertyName IN ('Use_Print_Amphur_Province', 'Use_PrintPrefixAddress')",
            "INSERT INTO SystemConf(Seq, PropertyName, Value1) VALUES(95, 'Use_Print_Amphur_Province', '" & amphurProvince & "'), (95, 'Use_PrintPrefixAddress', '" & prefix & "')")
    End Sub

    ''' <summary>A customer in province CSTAP and amphur CSTAA, with its address as branch 01.</summary>
    Private Shared Function AddressedCustomer(ByVal no As String) As Customer
        ' The amphur row names CSTAP as its province, so both descriptions can appear in the
        ' joined address.
        Exec("DELETE FROM Province WHERE ProvCode = 'CSTAP'", "INSERT INTO Province(ProvCode, ProvDesc) VALUES('CSTAP', 'Prov Five')",
            "DELETE FROM Amphur WHERE AmphurCode = 'CSTAA'", "INSERT INTO Amphur(AmphurCode, ProvCode, AmphurDesc) VALUES('CSTAA', 'CSTAP', 'Amphur Five')",
            "DELETE FROM CustomerAddress WHERE CustNo = '" & no & "'")
        ' The same parts go on the customer and on CustomerAddress branch 01, so customer-level
        ' and branch-level reads can be compared.
        Dim rec As Customer.CustomerType = NewCustomer(no)
        rec.Addr1 = "99/1 Sukhumvit Rd" : rec.Addr2 = "Soi 2" : rec.Tumbol = "Khlong Tan"
        rec.AmphurCode = "CSTAA" : rec.ProvCode = "CSTAP" : rec.Postcode = "10110"
        Dim cust As New Customer
        cust.AddCustomer(rec)
        Assert.True(New CustomerAddress().SaveCustomerAddress(New CustomerAddress.AddrType With {.CustNo = no, .BranchNo = "01",
            .Addr1 = rec.Addr1, .Addr2 = rec.Addr2, .Tumbol = rec.Tumbol, .AmphurCode = "CSTAA", .ProvCode = "CSTAP", .Postcode = "10110"}))
        Return cust
    End Function

    <Fact>
    Public Sub Addresses_are_joined_as_text_in_words()
        Dim cust As Customer = AddressedCustomer("CSTCA")
        Dim addr As New CustomerAddress
        ' The parts are joined with single spaces in this order: Addr1, Addr2, tumbol, amphur
        ' description, province description, postcode.
        Const Full As String = "99/1 Sukhumvit Rd Soi 2 Khlong Tan Amphur Five Prov Five 10110"
        Assert.Equal(Full, cust.GetAddress("CSTCA"))
        Assert.Equal(Full, addr.SelectCustomerAddress_Show(New DataSet, "CSTCA").Tables(0).Rows(0)("Address"))
        Exec("UPDATE CustomerAddress SET Addr3 = 'Bangkok' WHERE CustNo = 'CSTCA'")
        ' With Addr3 set, the branch read is expected to give Addr1, Addr2, Addr3 and the
        ' postcode, leaving out tumbol, amphur and province.
        Assert.Equal("99/1 Sukhumvit Rd Soi 2 Bangkok 10110", addr.GetAddrByCustByBranch("CSTCA", "01"))
        Try
            ' Each row holds the amphur-province switch, the prefix switch and the expected text.
            ' The setting 0,0 gives only the street lines, and 1,0 adds amphur, province and
            ' postcode. The setting 1,1 also adds the tumbol and prefixes ต., อ. and จ.
            For Each mode As String() In {({"0", "0", "99/1 Sukhumvit Rd Soi 2"}), ({"1", "0", "99/1 Sukhumvit Rd Soi 2 Amphur Five Prov Five 10110"}),
                                          ({"1", "1", "99/1 Sukhumvit Rd Soi 2 ต.Khlong Tan อ.Amphur Five จ.Prov Five 10110"})}
                PrintAddress(mode(0), mode(1))
                Assert.Equal(mode(2), cust.GetCustomerAddress_by_Customer("CSTCA"))
                Assert.Equal(mode(2), cust.GetCustomerAddress_by_Customer_Shipping("CSTCA", "01"))
            Next
        Finally
            ' The switches go back to 0 even when an assertion fails, so other tests see the plain
            ' layout.
            PrintAddress("0", "0")
        End Try
    End Sub

    <Fact>
    Public Sub A_shipping_address_in_prefix_style_takes_the_parts_of_its_own_branch()
        Dim cust As Customer = AddressedCustomer("CSTSH")
        ' Branch 02 gets its own street, tumbol and postcode under the same amphur and province.
        Exec("INSERT INTO CustomerAddress(CustNo, BranchNo, Addr1, Addr2, Tumbol, AmphurCode, ProvCode, Postcode)" &
            " VALUES('CSTSH', '02', '7 Rama 4', 'Soi 9', 'Bang Rak', 'CSTAA', 'CSTAP', '10500')")
        Try
            PrintAddress("1", "1")
            ' Every street, tumbol and postcode part is expected to come from branch 02, and none
            ' from the customer record or branch 01.
            Assert.Equal("7 Rama 4 Soi 9 ต.Bang Rak อ.Amphur Five จ.Prov Five 10500", cust.GetCustomerAddress_by_Customer_Shipping("CSTSH", "02"))
        Finally
            PrintAddress("0", "0")
        End Try
    End Sub
End Class
