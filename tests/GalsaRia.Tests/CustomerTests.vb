''' <summary>
''' Customers (L18), customer addresses (L19) and the dummy customer (L20), run through the classes'
''' calls against MariaDB. Every code used here starts with CU5 and is cleared by the test using it.
''' </summary>
Public Class CustomerTests
    Public Sub New()
        Connect()
    End Sub

    Private Shared Function NewCustomer(ByVal no As String) As Customer.CustomerType
        Exec("DELETE FROM Customer WHERE CustNo = '" & no & "'")
        Exec("DELETE FROM CustomerPromotion WHERE CustNo = '" & no & "'")
        Return New Customer.CustomerType With {.CustNo = no, .CustName = "Shop " & no, .GroupCode = "CU5G",
            .ShopTypeCode = "CU5S", .ProvCode = "CU5P", .AmphurCode = "CU5A", .Status = "1", .PayType = "CR",
            .Term = 30, .Limit = 5000, .Balance = 120.5, .CompanyID = "CU5C", .BranchCode = "CU5B",
            .Latitude = "13.75", .Longtitude = "100.5"}
    End Function

    <Fact>
    Public Sub A_customer_is_added_read_back_by_number_and_edited()
        Exec("DELETE FROM Province WHERE ProvCode = 'CU5P'")
        Exec("INSERT INTO Province(ProvCode, ProvDesc) VALUES('CU5P', 'Province five')")
        Dim rec As Customer.CustomerType = NewCustomer("CU5ADD")
        Dim cust As New Customer
        Assert.Equal(1S, cust.AddCustomer(rec))

        Dim row As DataRow = cust.GetCustomerByCustNo("CU5ADD ").Tables("Customer").Rows(0)
        Assert.Equal("Shop CU5ADD", row("CustName"))
        Assert.Equal("Province five", row("ProvDesc"))
        Assert.Equal(5000.0, CDbl(row("Limit")))
        Assert.Equal(30, CInt(row("Term")))

        rec.CustName = "Renamed"
        rec.Limit = 750
        Assert.Equal(1S, cust.EditCustomer(rec))
        row = Query("SELECT CustName, `Limit` FROM Customer WHERE CustNo = 'CU5ADD'").Rows(0)
        Assert.Equal("Renamed", row("CustName"))
        Assert.Equal(750.0, CDbl(row("Limit")))
        Assert.Equal(1S, cust.DeleteCustomer("CU5ADD"))
        Assert.False(cust.ExistCustomer("CU5ADD"))
    End Sub

    <Fact>
    Public Sub Lookups_read_name_credit_and_price_list_of_one_customer()
        Dim rec As Customer.CustomerType = NewCustomer("CU5LK")
        Dim cust As New Customer
        Dialogs.Shown()
        cust.AddCustomer(rec)
        Assert.Equal("Shop CU5LK", cust.GetCustomerName("CU5LK"))
        Assert.Equal(30S, cust.GetCreditTerm("CU5LK"))
        Assert.Equal("CR", cust.GetPayType("CU5LK"))
        Assert.True(cust.IsExistCustomer("CU5LK"))
        Assert.False(cust.Exist_Customer("CU5NONE"))
        Assert.True(CBool(cust.UpdateCustomer_CreditBalance("CU5LK", 1234.567891)))
        Assert.Equal(1234.5679, cust.GetBalanceCredit("CU5LK"))

        Exec("DELETE FROM CustomerRoute WHERE CustNo = 'CU5LK'")
        Exec("INSERT INTO CustomerRoute(CustNo, RouteNo) VALUES('CU5LK', 'CU5R')")
        Assert.Equal("Shop CU5LK", cust.GetCustomerNameByCustNoByRoute("CU5LK", "CU5R"))
        Assert.Equal("", cust.GetCustomerNameByCustNoByRoute("CU5LK", "CU5X"))

        ' The lookup's PriceListNo column is the DiscSeq of the customer's 'PRL' row.
        Exec("INSERT INTO CustomerPromotion(CustNo, DiscSeq, PriceListNo, DiscPromByItem1) VALUES('CU5LK', 'SEQ5', 'PL5', 'PRL')")
        Dim found As DataRow = cust.GetCustomerLookup("CU5G").Select("CustNo = 'CU5LK'")(0)
        Assert.Equal("SEQ5", found("PriceListNo"))
        Assert.Equal("PL5", cust.GetPriceListNo("CU5LK"))
        Assert.Equal(0, Dialogs.Shown().Count)
    End Sub

    <Fact>
    Public Sub Export_flag_is_set_once_and_an_edit_clears_it()
        Dim rec As Customer.CustomerType = NewCustomer("CU5EX")
        Dim cust As New Customer
        cust.AddCustomer(rec)
        Dim ds As New DataSet
        Assert.True(cust.Select_Customer_Export(ds, True))
        Assert.Single(ds.Tables("Customer").Select("CustNo = 'CU5EX'"))

        Assert.True(cust.Export_Customer("CU5EX"))
        Exec("UPDATE Customer SET ExportedDate = '2020-01-02 03:04:05' WHERE CustNo = 'CU5EX'")
        Assert.True(cust.Export_Customer("CU5EX"))
        Dim row As DataRow = Query("SELECT Exported, ExportedDate FROM Customer WHERE CustNo = 'CU5EX'").Rows(0)
        Assert.Equal(1, CInt(row("Exported")))
        Assert.Equal(New Date(2020, 1, 2, 3, 4, 5), CDate(row("ExportedDate")))
        ds = New DataSet
        cust.Select_Customer_Export(ds, True)
        Assert.Empty(ds.Tables("Customer").Select("CustNo = 'CU5EX'"))

        cust.EditCustomer(rec)
        row = Query("SELECT Exported, ExportedDate FROM Customer WHERE CustNo = 'CU5EX'").Rows(0)
        Assert.Equal(0, CInt(row("Exported")))
        Assert.True(IsDBNull(row("ExportedDate")))
    End Sub

    <Fact>
    Public Sub Import_calls_report_failures_through_ERR_and_keep_stored_GPS()
        Dim rec As Customer.CustomerType = NewCustomer("CU5IM")
        Dim cust As New Customer
        cust.ERR = ""
        Assert.True(cust.AddCustomer_Import(rec))
        Assert.False(cust.AddCustomer_Import(rec))
        Assert.Contains("Duplicate", cust.ERR)

        ' An import row without coordinates keeps the stored ones.
        cust.ERR = ""
        rec.Latitude = " "
        rec.Longtitude = Nothing
        rec.CustName = "Imported"
        Assert.True(cust.EditCustomer_Import(rec))
        Assert.Equal("", cust.ERR)
        Dim row As DataRow = Query("SELECT CustName, Latitude, Longtitude FROM Customer WHERE CustNo = 'CU5IM'").Rows(0)
        Assert.Equal("Imported", row("CustName"))
        Assert.Equal("13.75", row("Latitude"))

        rec.Latitude = "14.1"
        rec.Longtitude = "101.2"
        Assert.True(cust.UpdateCustomerGPS_Import(rec))
        Assert.Equal("101.2", Scalar("SELECT Longtitude FROM Customer WHERE CustNo = 'CU5IM'"))
        rec.Balance = 99
        Assert.True(cust.EditCustomerCredit_Import(rec))
        Assert.Equal(99.0, CDbl(Scalar("SELECT Balance FROM Customer WHERE CustNo = 'CU5IM'")))

        rec.CustNo = "CU5IM2"
        cust.DeleteCustomer_Import("CU5IM2")
        Assert.True(cust.SaveCustomerGPS_Import(rec))
        Assert.False(cust.EditCustomerCredit_Import(New Customer.CustomerType With {.CustNo = "CU5NONE", .Balance = 1}))
        Assert.True(cust.DeleteCustomer_Import("CU5IM2"))
        Assert.False(cust.ExistCustomer("CU5IM2"))
    End Sub

    <Fact>
    Public Sub A_one_time_customer_is_told_apart_and_its_document_address_is_kept()
        Dim rec As Customer.CustomerType = NewCustomer("CU5OT")
        rec.OneTime = 1
        Dim cust As New Customer
        Assert.True(cust.Save_Customer_OneTime(rec))
        Assert.True(cust.Exist_Customer_OneTime("CU5OT"))
        Assert.True(cust.Exist_OneTime("CU5OT"))
        ' Columns the one-time insert leaves out take their defaults.
        Assert.Equal(0, CInt(Scalar("SELECT Term FROM Customer WHERE CustNo = 'CU5OT'")))
        cust.AddCustomer(NewCustomer("CU5REG"))
        Assert.False(cust.Exist_Customer_OneTime("CU5REG"))
        Assert.True(cust.Exist_Customer("CU5REG"))

        Exec("DELETE FROM CustOneTime WHERE SalesNo = 'CU5S1'")
        Exec("INSERT INTO CustOneTime(SalesNo, DocNo, CustName, NewOneTime) VALUES('CU5S1', 'CU5D1', 'Walk-in', 1)")
        Assert.Equal("Walk-in", cust.GetCustomerName_OneTime("CU5S1", "CU5D1"))
        Dim addr As New CustomerAddress
        Assert.True(addr.UpdateCustomerAddress_OneTime(New CustomerAddress.AddrType With {.SalesNo = "CU5S1", .DocNo = "CU5D1",
            .CustName = "Walk-in Ltd", .Addr1 = "1 Road", .Phone = "0800", .TaxID = "T5"}))
        Dim back As CustomerAddress.AddrType = addr.GetCustomerAddress_OneTime("CU5S1", "CU5D1")
        Assert.True(back.IsRecord)
        Assert.Equal("Walk-in Ltd", back.CustName)
        Assert.Equal("0800", back.Phone)
        Dim ds As New DataSet
        cust.Select_OneTime(ds, "CU5S1", "CU5D1")
        Assert.Equal("T5", ds.Tables(0).Rows(0)("TaxID"))
    End Sub

    <Fact>
    Public Sub Price_list_promotion_is_kept_per_customer_and_list()
        Dim cust As New Customer
        cust.AddCustomer(NewCustomer("CU5PR"))
        Assert.False(cust.IsExistCustomerPromotion_IN_PriceList("CU5PR"))
        Assert.True(cust.SaveCustomerPromotion_PriceList("CU5PR", "CU5PL1"))
        Assert.True(cust.IsExistCustomerPromotion_IN_PriceList("CU5PR"))
        Assert.True(cust.UpdateCustomerPromotion_PriceList("CU5PR", "CU5PL2"))

        Dim prom As Customer.CustomerPromotion = cust.GetCustomerPromotion("CU5PR")
        Assert.True(prom.IsRecord)
        Assert.Equal("CU5PL2", prom.PriceListNo)
        Assert.Equal("PriceList", prom.DiscSeq)
        Assert.False(cust.GetCustomerPromotion("CU5PR", "BLL").IsRecord)
        Dim ds As DataSet = cust.Select_CustomerPriceList(New DataSet, "CU5PL2")
        Assert.Single(ds.Tables(0).Select("CustNo = 'CU5PR'"))

        ' A bill discount row of the same customer is not touched by the price-list delete.
        prom.DiscSeq = "CU5BD"
        prom.DiscItem1 = "BLL"
        Assert.True(cust.SaveCustomerPromotion(prom))
        Assert.True(cust.DeleteCustomer_PriceList("CU5PR"))
        Assert.Equal("", cust.GetPriceListNo("CU5PR"))
        Assert.Equal("CU5BD", cust.GetDiscSeq("CU5PR"))
    End Sub

    <Fact>
    Public Sub Promotions_of_a_customer_list_only_approved_headers()
        Exec("DELETE FROM PromHeader WHERE PromNo LIKE 'CU5%'")
        Exec("INSERT INTO PromHeader(PromType, PromNo, PromDesc, Ordering, Approved) VALUES('P', 'CU5N1', 'Approved', 1, 1), ('P', 'CU5N2', 'Draft', 2, 0)")
        Dim cust As New Customer
        cust.Delete_CustPromotion("CU5CP")
        For Each no As String In {"CU5N1", "CU5N2"}
            Assert.True(cust.Save_CustPromotion(New Customer.CustPromotion With {.CustNo = "CU5CP", .PromType = "P", .PromNo = no, .CreatedDate = "01/01/2024", .Priority = 1}))
        Next
        Assert.True(cust.Save_CustPromotion(New Customer.CustPromotion With {.IsRecord = True, .CustNo = "CU5CP", .PromType = "P", .PromNo = "CU5N1", .CreatedDate = "02/01/2024", .Priority = 2}))
        Dim ds As DataSet = cust.Select_CustPromotion(New DataSet, "CU5CP")
        Dim rows As DataRow() = ds.Tables(0).Select()
        Assert.Single(rows)
        Assert.Equal("CU5N1", rows(0)("PromNo"))
        Assert.Equal("02/01/2024", rows(0)("CreatedDate"))
        Assert.True(cust.Exist_CustPromotion_By_Promotion("P", "CU5N2"))
        Assert.True(cust.Delete_CustPromotion_ByPromotion("P", "CU5N2"))
        Assert.False(cust.Exist_CustPromotion_By_Promotion("P", "CU5N2"))
    End Sub

    <Fact>
    Public Sub Customer_filters_limit_rows_to_the_login_branches_and_sales()
        Exec("DELETE FROM EmpOfBranch WHERE EmpCode = 'CU5E'")
        Exec("INSERT INTO EmpOfBranch(EmpCode, BranchCode) VALUES('CU5E', 'CU5B')")
        Exec("DELETE FROM Employee WHERE EmpCode IN ('CU5E', 'CU5E2')")
        Exec("INSERT INTO Employee(EmpCode, ManagerNo) VALUES('CU5E', ''), ('CU5E2', 'CU5E')")
        Exec("DELETE FROM CustOneTime WHERE SalesNo IN ('CU5E2', 'CU5X')")
        Exec("INSERT INTO CustOneTime(SalesNo, DocNo) VALUES('CU5E2', 'CU5F1'), ('CU5X', 'CU5F2')")
        Dim cust As New Customer
        cust.AddCustomer(NewCustomer("CU5F"))
        Dim other As Customer.CustomerType = NewCustomer("CU5F2")
        other.BranchCode = "CU5OTHER"
        cust.AddCustomer(other)
        Dialogs.Shown()
        Dim saved As UserAccount.UserAccountRecord = mDeclaration.Login_Account
        Try
            mDeclaration.Login_Account = New UserAccount.UserAccountRecord With {.UserID = "cu5", .GroupID = "Sales", .EmpCode = "CU5E"}
            Dim t As DataTable = Query(cust.Filter_Security_Branch1("SELECT CustNo FROM Customer", True) & " AND CustNo LIKE 'CU5F%'")
            Assert.Equal({"CU5F"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
            t = Query(cust.Filter_Security_Sales("SELECT DocNo FROM CustOneTime WHERE DocNo LIKE 'CU5F%'", False))
            Assert.Equal({"CU5F1"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())

            ' A login without an employee code gets no condition, and no bare WHERE.
            mDeclaration.Login_Account.EmpCode = ""
            Assert.Equal("SELECT CustNo FROM Customer", cust.Filter_Security_Branch1("SELECT CustNo FROM Customer", True))
            Assert.Equal("SELECT DocNo FROM CustOneTime", cust.Filter_Security_Sales("SELECT DocNo FROM CustOneTime", True))
            mDeclaration.Login_Account.GroupID = " Admin "
            Assert.Equal("SELECT CustNo FROM Customer", cust.Filter_Security_Branch1("SELECT CustNo FROM Customer", True))
        Finally
            mDeclaration.Login_Account = saved
        End Try
        Assert.Equal(0, Dialogs.Shown().Count)
    End Sub

    <Fact>
    Public Sub Customer_addresses_are_saved_read_changed_and_removed()
        Exec("DELETE FROM CustomerAddress WHERE CustNo = 'CU5AD'")
        Dim addr As New CustomerAddress
        Dim rec As New CustomerAddress.AddrType With {.CustNo = "CU5AD", .BranchNo = "01", .BranchName = "Head", .Addr1 = "9 Moo 1", .ProvCode = "CU5P", .Postcode = "10110", .Phone = "021"}
        Assert.True(addr.SaveCustomerAddress(rec))
        rec.BranchName = "Head office"
        Assert.True(addr.UpdateCustomerAddress(rec))
        Dim back As CustomerAddress.AddrType = addr.GetCustomerAddress("CU5AD", "01")
        Assert.True(back.IsRecord)
        Assert.Equal("Head office", back.BranchName)
        Assert.Equal("10110", back.Postcode)
        Assert.Single(addr.SelectCustomerAddress(New DataSet, "CU5AD").Tables(0).Rows)
        addr.DeleteCustomerAddress("CU5AD", "01")
        Assert.False(addr.GetCustomerAddress("CU5AD", "01").IsRecord)
    End Sub

    <Fact>
    Public Sub Dummy_customer_documents_move_to_the_real_customer_once()
        Exec("DELETE FROM Transac_Header WHERE DocNo = 'CU5INV'")
        Exec("INSERT INTO Transac_Header(DocNo, TransacType, CustNo) VALUES('CU5INV', '3', 'CU5DUMMY')")
        Exec("DELETE FROM OrderHeader WHERE OrderNo = 'CU5ORD'")
        Exec("INSERT INTO OrderHeader(OrderNo, CustNo) VALUES('CU5ORD', 'CU5DUMMY')")
        Dim dummy As New DummyCustomer
        Dim rec As New DummyCustomer.DummyCustomerType With {.DocNo = "CU5INV", .DummyCustNo = "CU5DUMMY", .NewCustNo = "CU5REAL"}
        Assert.True(dummy.Update_DummyCustomer_Invoice_Transactoin(rec))
        Assert.False(dummy.Update_DummyCustomer_Invoice_Transactoin(rec))
        Assert.Equal("CU5REAL", Scalar("SELECT CustNo FROM Transac_Header WHERE DocNo = 'CU5INV'"))
        rec.DocNo = "CU5ORD"
        Assert.True(dummy.Update_DummyCustomer_OB_Transactoin(rec))
        Assert.Equal("CU5REAL", Scalar("SELECT CustNo FROM OrderHeader WHERE OrderNo = 'CU5ORD'"))
    End Sub

    <Fact>
    Public Sub Customer_reads_by_name_group_route_and_one_time_carry_the_credit_limit()
        Dim rec As Customer.CustomerType = NewCustomer("CU5LM")
        rec.GroupCode = "CU5LG" : rec.ShopTypeCode = "CU5LS" : rec.OneTime = 1
        Dim cust As New Customer
        cust.AddCustomer(rec)
        Exec("UPDATE Customer SET RouteNo = 'CU5LR' WHERE CustNo = 'CU5LM'", "DELETE FROM CustomerRoute WHERE CustNo = 'CU5LM'",
            "INSERT INTO CustomerRoute(CustNo, RouteNo) VALUES('CU5LM', 'CU5LR')", "DELETE FROM RouteInfo WHERE RouteNo = 'CU5LR'",
            "INSERT INTO RouteInfo(RouteNo, SalesNo) VALUES('CU5LR', 'CU5LSALES')")
        Dialogs.Shown()
        For Each t As DataTable In {cust.GetCustomerByCustName("Shop CU5LM").Tables(0), cust.GetCustomerByTripGroup("CU5LG"),
                                    cust.GetCustomerListByTripGroup_("CU5LG").Tables(0), cust.GetCustomerListByRouteNoByShopType("CU5LR", "CU5LS").Tables(0),
                                    cust.GetCustomerByRouteNoByShopType("CU5LR", "CU5LS").Tables(0), cust.GetCustomerByBetweenRouteNo("CU5LR", "CU5LR").Tables(0),
                                    cust.GetCustomerAll().Tables(0)}
            Assert.Equal(5000.0, CDbl(t.Select("CustNo = 'CU5LM'").Single()("Limit")))
        Next
        Assert.Equal("CU5LM", cust.GetOneTimeCode("CU5LSALES"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    ''' <summary>Sets the two SystemConf switches of the printed address.</summary>
    Private Shared Sub PrintAddress(ByVal amphurProvince As String, ByVal prefix As String)
        Exec("DELETE FROM SystemConf WHERE PropertyName IN ('Use_Print_Amphur_Province', 'Use_PrintPrefixAddress')",
            "INSERT INTO SystemConf(Seq, PropertyName, Value1) VALUES(95, 'Use_Print_Amphur_Province', '" & amphurProvince & "'), (95, 'Use_PrintPrefixAddress', '" & prefix & "')")
    End Sub

    ''' <summary>A customer in province CU5AP and amphur CU5AA, with its address as branch 01.</summary>
    Private Shared Function AddressedCustomer(ByVal no As String) As Customer
        Exec("DELETE FROM Province WHERE ProvCode = 'CU5AP'", "INSERT INTO Province(ProvCode, ProvDesc) VALUES('CU5AP', 'Prov Five')",
            "DELETE FROM Amphur WHERE AmphurCode = 'CU5AA'", "INSERT INTO Amphur(AmphurCode, ProvCode, AmphurDesc) VALUES('CU5AA', 'CU5AP', 'Amphur Five')",
            "DELETE FROM CustomerAddress WHERE CustNo = '" & no & "'")
        Dim rec As Customer.CustomerType = NewCustomer(no)
        rec.Addr1 = "99/1 Sukhumvit Rd" : rec.Addr2 = "Soi 2" : rec.Tumbol = "Khlong Tan"
        rec.AmphurCode = "CU5AA" : rec.ProvCode = "CU5AP" : rec.Postcode = "10110"
        Dim cust As New Customer
        cust.AddCustomer(rec)
        Assert.True(New CustomerAddress().SaveCustomerAddress(New CustomerAddress.AddrType With {.CustNo = no, .BranchNo = "01",
            .Addr1 = rec.Addr1, .Addr2 = rec.Addr2, .Tumbol = rec.Tumbol, .AmphurCode = "CU5AA", .ProvCode = "CU5AP", .Postcode = "10110"}))
        Return cust
    End Function

    <Fact>
    Public Sub Addresses_are_joined_as_text_in_words()
        Dim cust As Customer = AddressedCustomer("CU5CA")
        Dim addr As New CustomerAddress
        Const Full As String = "99/1 Sukhumvit Rd Soi 2 Khlong Tan Amphur Five Prov Five 10110"
        Assert.Equal(Full, cust.GetAddress("CU5CA"))
        Assert.Equal(Full, addr.SelectCustomerAddress_Show(New DataSet, "CU5CA").Tables(0).Rows(0)("Address"))
        Exec("UPDATE CustomerAddress SET Addr3 = 'Bangkok' WHERE CustNo = 'CU5CA'")
        Assert.Equal("99/1 Sukhumvit Rd Soi 2 Bangkok 10110", addr.GetAddrByCustByBranch("CU5CA", "01"))
        Try
            For Each mode As String() In {({"0", "0", "99/1 Sukhumvit Rd Soi 2"}), ({"1", "0", "99/1 Sukhumvit Rd Soi 2 Amphur Five Prov Five 10110"}),
                                          ({"1", "1", "99/1 Sukhumvit Rd Soi 2 ต.Khlong Tan อ.Amphur Five จ.Prov Five 10110"})}
                PrintAddress(mode(0), mode(1))
                Assert.Equal(mode(2), cust.GetCustomerAddress_by_Customer("CU5CA"))
                Assert.Equal(mode(2), cust.GetCustomerAddress_by_Customer_Shipping("CU5CA", "01"))
            Next
        Finally
            PrintAddress("0", "0")
        End Try
    End Sub

    <Fact>
    Public Sub A_shipping_address_in_prefix_style_takes_the_parts_of_its_own_branch()
        Dim cust As Customer = AddressedCustomer("CU5SH")
        Exec("INSERT INTO CustomerAddress(CustNo, BranchNo, Addr1, Addr2, Tumbol, AmphurCode, ProvCode, Postcode)" &
            " VALUES('CU5SH', '02', '7 Rama 4', 'Soi 9', 'Bang Rak', 'CU5AA', 'CU5AP', '10500')")
        Try
            PrintAddress("1", "1")
            Assert.Equal("7 Rama 4 Soi 9 ต.Bang Rak อ.Amphur Five จ.Prov Five 10500", cust.GetCustomerAddress_by_Customer_Shipping("CU5SH", "02"))
        Finally
            PrintAddress("0", "0")
        End Try
    End Sub
End Class
