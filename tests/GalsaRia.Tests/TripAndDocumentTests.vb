''' <summary>
''' Integration tests that run the trip group, trip schedule, shop type, document type and
''' running-number classes against a live database. The constructor connects, logs in as
''' administrator and rebuilds two branches; each test then deletes and reinserts its own
''' prd-prefixed rows before calling the class under test. Results are checked through the classes'
''' return values and through direct SQL via Scalar, Query and Exec. The login in mDeclaration is
''' shared state, so the one test that switches user restores the administrator in a Finally block.
''' SetNumbers replaces the RunningNumber row so that each document counter starts from a known
''' value.
''' </summary>
Public Class TripAndDocumentTests
    Public Sub New()
        Connect()
        LoginAsAdmin()
        ' Runs before every test, so each test finds prdB1 and prdB2 tied to the companies prdCO1
        ' and prdCO2; the company lookups below depend on these links.
        Exec("DELETE FROM Branch WHERE BranchCode IN ('prdB1', 'prdB2')",
            "INSERT INTO Branch(BranchCode, BranchName, CompanyID) VALUES('prdB1', 'Branch One', 'prdCO1'), ('prdB2', 'Branch Two', 'prdCO2')")
    End Sub

    Private Shared Function Group(ByVal code As String, ByVal name As String, ByVal branch As String) As TripGroup.TripGroupType
        Return New TripGroup.TripGroupType With {.GroupCode = code, .GroupName = name, .BranchCode = branch}
    End Function

    <Fact>
    Public Sub TripGroup_add_read_edit_lookup_and_delete()
        ' Customer prdCU2 is placed in group prdT1 with no branch so that UpdateBranch_IN_Customer
        ' can later be seen copying the group's branch onto it.
        Exec("DELETE FROM TripGroup WHERE GroupCode = 'prdT1'", "DELETE FROM Customer WHERE CustNo = 'prdCU2'",
            "INSERT INTO Customer(CustNo, GroupCode) VALUES('prdCU2', 'prdT1')")
        Dim tg As New TripGroup
        Assert.True(tg.AddTripGroup(Group("prdT1", "North", "prdB1")))
        Dim row As DataRow = tg.GetTripGroup("prdT1").Rows(0)
        Assert.Equal("North", row("GroupName"))
        Assert.Equal("Branch One", row("BranchName"))
        ' Moving the group to prdB2 is what makes the company lookups below return prdCO2 rather
        ' than prdCO1.
        Assert.True(tg.EditTripGroup(Group("prdT1", "North 2", "prdB2")))
        Assert.Equal("North 2", tg.GetGroupName("prdT1"))
        Assert.Equal("prdB2", tg.GetGroupBranch("prdT1"))
        Assert.Equal("prdCO2", tg.GetGroupBranchCompany("prdB2"))
        Assert.Equal("prdCO2", tg.GetCompanyID_byBranchCode("prdB2"))
        Assert.Equal({"prdT1"}, Codes(tg.GetTripGroup(), "GroupCode", "prdT1"))
        ' The branch filter is passed already wrapped in SQL quotes, so the method takes a quoted
        ' code list rather than a bare code.
        Assert.Equal({"prdT1"}, Codes(tg.GetTripGroup_Branch("'prdB2'"), "GroupCode", "prdT1"))
        Assert.Equal({"prdT1"}, Codes(tg.Lookup_TripGroup(New DataSet).Tables("TripGroup"), "GroupCode", "prdT1"))
        Dim combo As DataTable = tg.Select_TripGroup_Name_Combobox_SelectALL().Tables("TripGroup")
        ' The combo table is expected to open with the " #1ALL" row, and each real row's name is
        ' the code, two spaces and the name.
        Assert.Equal(" #1ALL", combo.Rows(0)("GroupCode"))
        Assert.Equal({"prdT1  North 2"}, Codes(combo, "GroupName", "prdT1"))

        Assert.True(tg.UpdateBranch_IN_Customer("prdT1", "prdB2", "prdCO2"))
        Assert.Equal("prdB2", Scalar("SELECT BranchCode FROM Customer WHERE CustNo = 'prdCU2'"))
        ' DeleteTripGroup returns the affected row count, and IsExist then returns a zero count
        ' for the same code.
        Assert.Equal(1, CInt(tg.DeleteTripGroup("prdT1")))
        Assert.Equal(0, CInt(tg.IsExist("prdT1")))
    End Sub

    <Fact>
    Public Sub TripGroup_rules_existence_import_errors_and_branch_security()
        Exec("DELETE FROM TripGroup WHERE GroupCode IN ('prdT2', 'prdT3')", "DELETE FROM EmpOfBranch WHERE EmpCode = 'prdE'",
            "INSERT INTO EmpOfBranch(EmpCode, BranchCode) VALUES('prdE', 'prdB1')")
        Dim tg As New TripGroup
        Assert.True(tg.AddTripGroup_Import(Group("prdT2", "West", "prdB1")))
        ' A second import of the same code fails; the failure is reported by a False return, with
        ' the database's duplicate-key text left in ERR.
        Assert.False(tg.AddTripGroup_Import(Group("prdT2", "West", "prdB1")))
        Assert.Contains("Duplicate entry", tg.ERR)
        Assert.True(tg.AddTripGroup(Group("prdT3", "South", "prdB2")))
        Assert.True(tg.EditTripGroup_Import(Group("prdT2", "West 2", "prdB1")))
        ' Editing a code that has no row returns False rather than succeeding on zero rows.
        Assert.False(tg.EditTripGroup_Import(Group("prdT9", "None", "prdB1")))
        Assert.True(tg.Exist_TripGroup("prdT2"))
        Assert.False(tg.Exist_TripGroup("prdT9"))

        ' A user outside the administrator groups sees the trip groups of his own branches only.
        mDeclaration.Login_Account = New UserAccount.UserAccountRecord With {.GroupID = "Sales", .UserID = "prdU", .EmpCode = "prdE"}
        ' prdE is linked only to prdB1 through EmpOfBranch, so prdT2 (branch prdB1) should be
        ' visible and prdT3 (branch prdB2) hidden.
        Try
            Dim mine As String() = Codes(tg.Lookup_TripGroup(New DataSet).Tables("TripGroup"), "GroupCode", "prdT")
            Assert.Contains("prdT2", mine)
            Assert.DoesNotContain("prdT3", mine)
            Assert.DoesNotContain("prdT3", Codes(tg.GetTripGroup(), "GroupCode", "prdT"))
        Finally
            ' Restoring the administrator here keeps a failed assertion from leaving the
            ' restricted login in place for later calls.
            LoginAsAdmin()
        End Try
        Assert.Contains("prdT3", Codes(tg.GetTripGroup(), "GroupCode", "prdT"))
    End Sub

    Private Shared Function Visit(ByVal group As String, ByVal day As String) As TripSchedule.TripScheduleType
        Return New TripSchedule.TripScheduleType With {.SalesNo = "prdS1", .GroupCode = group, .VisitDate = day}
    End Function

    <Fact>
    Public Sub TripSchedule_add_read_and_delete_visits()
        ' Only prdT5 gets a TripGroup and member row; prdT6 is scheduled but has no TripGroup row,
        ' which the name-joined queries below rely on.
        Exec("DELETE FROM TripSchedule WHERE SalesNo = 'prdS1'", "DELETE FROM TripGroup WHERE GroupCode IN ('prdT5', 'prdT6')",
            "DELETE FROM TripGroupMember WHERE GroupCode = 'prdT5'",
            "INSERT INTO TripGroup(GroupCode, GroupName) VALUES('prdT5', 'East')", "INSERT INTO TripGroupMember(GroupCode) VALUES('prdT5')")
        Dim ts As New TripSchedule
        Assert.True(ts.AddTripSchedule(Visit("prdT5", "2024-03-04")))
        Assert.True(ts.AddTripSchedule(Visit("prdT5", "2024-03-11")))
        Assert.True(ts.AddTripSchedule_Import(Visit("prdT6", "2024-03-04")))
        Assert.False(ts.AddTripSchedule_Import(Visit("prdT6", "2024-03-04")))
        Assert.Contains("Duplicate entry", ts.ERR)
        Assert.True(ts.IsExistTripSchedule("prdS1", "prdT5", "2024-03-11"))
        Assert.False(ts.IsExistTripSchedule("prdS1", "prdT6", "2024-03-11"))

        ' Three visits exist: prdT5 on 4 and 11 March and prdT6 on 4 March.
        Assert.Equal(3, ts.GetTripSchedule("prdS1").Rows.Count)
        Dim days As DataTable = ts.GetVisitDate("prdS1")
        ' Visit dates come back one per date, newest first, with a day-first display column; the
        ' two visits on 4 March give a single date row.
        Assert.Equal({"2024-03-11", "2024-03-04"}, Codes(days, "VisitDate", "2024"))
        Assert.Equal("11/03/2024", days.Rows(0)("VisitDateDisplay"))
        Assert.Equal(1, ts.GetVisitDate("prdS1", "prdT6").Rows.Count)
        ' Only the two prdT5 visits are expected, the group that has a TripGroup row to supply
        ' GroupName; prdT6 is left out.
        Dim named As DataTable = ts.GetTripScheduleBySalesNo("prdS1")
        Assert.Equal({"prdT5", "prdT5"}, Codes(named, "GroupCode"))
        Assert.Equal("East", named.Rows(0)("GroupName"))
        Assert.Equal(1, ts.GetTripScheduleBySalesNo_GroupBy_TripGroup("prdS1").Rows.Count)
        Assert.Equal({"prdT5", "prdT6"}, Codes(ts.GetTripScheduleByVisitDate("prdS1", "2024-03-04"), "GroupCode"))
        ' The range 5–31 March takes in only the 11 March visit, so prdT5 alone is returned.
        Assert.Equal({"prdT5"}, Codes(ts.GetTripScheduleLongTime("prdS1", "2024-03-05", "2024-03-31"), "GroupCode"))

        Assert.True(ts.Update_TripSchedule_last_modified("prdT6"))
        Assert.True(ts.Update_TripGroup_last_modified("prdT5"))
        Assert.True(ts.Update_TripGroupMember_last_modified("prdT5"))
        ' Checks that the schedule update stamped last_modified on the prdT6 row.
        Assert.False(IsDBNull(Scalar("SELECT last_modified FROM TripSchedule WHERE SalesNo = 'prdS1' AND GroupCode = 'prdT6'")))

        ' Each delete overload narrows differently: sales, group and date remove one visit; sales
        ' and date remove the 11 March visit; sales and group remove prdT6. That leaves nothing
        ' for the final sales-only delete, which returns 0.
        Assert.Equal(1, CInt(ts.DeleteTripSchedule("prdS1", "prdT5", "2024-03-04")))
        Assert.Equal(1, CInt(ts.DeleteTripSchedule("prdS1", "2024-03-11")))
        Assert.Equal(1, CInt(ts.DeleteTripSchedule_TripGroup("prdS1", "prdT6")))
        Assert.Equal(0, CInt(ts.DeleteTripSchedule("prdS1")))
    End Sub

    Private Shared Function Shop(ByVal code As String, ByVal name As String) As ShopType.ShopTypeType
        ' Only some discount and promotion fields are filled, so the later edit can show an unset
        ' field such as FreeItemPromByItem2 being written.
        Return New ShopType.ShopTypeType With {.ShopTypeCode = code, .ShopTypeName = name, .DiscSeq = "D1", .DiscPromByItem1 = "P1",
            .FreeItemPromByGroup3 = "F3", .DirectShipPromByGroup3 = "S3"}
    End Function

    <Fact>
    Public Sub ShopType_add_read_edit_lookup_and_delete()
        Exec("DELETE FROM ShopType WHERE ShopTypeCode = 'prdSH1'", "DELETE FROM DiscSeqHeader WHERE DiscSeq = 'prdSH1'")
        Dim st As New ShopType
        Dim rec As ShopType.ShopTypeType = Shop("prdSH1", "Mini mart")
        ' AddShopType and EditShopType return affected row counts, not Booleans.
        Assert.Equal(1, CInt(st.AddShopType(rec)))
        Dim row As DataRow = st.GetShopTypeByShopTypeCode("prdSH1").Tables("ShopType").Rows(0)
        Assert.Equal("Mini mart", row("ShopTypeName"))
        Assert.Equal("S3", row("DirectShipPromByGroup3"))
        rec.ShopTypeName = "Mini mart 2" : rec.FreeItemPromByItem2 = "F2"
        Assert.Equal(1, CInt(st.EditShopType(rec)))
        Assert.Equal("Mini mart 2", st.GetShopTypeName("prdSH1"))
        Assert.Equal("F2", Scalar("SELECT FreeItemPromByItem2 FROM ShopType WHERE ShopTypeCode = 'prdSH1'"))
        Assert.Equal(1, CInt(st.UpdateDiscSeq("prdSH1", "D9")))
        Assert.Equal("D9", st.GetDiscSeq("prdSH1"))
        Assert.Equal({"prdSH1"}, Codes(st.GetShopTypeAll().Tables("ShopType"), "ShopTypeCode", "prdSH1"))
        Assert.Equal({"prdSH1  Mini mart 2"}, Codes(st.Select_ShopType_Name_Combobox_SelectALL().Tables("ShopType"), "ShopTypeName", "prdSH1"))
        ' GetShopType_Name is expected to open with a " #0Select" placeholder row.
        Assert.Equal(" #0Select", st.GetShopType_Name().Tables("ShopType").Rows(0)("ShopTypeCode"))

        ' The lookup shows the shop type's own discount sequence header (DiscType 'SH') and whether it is approved.
        Dim look As DataRow = st.Lookup_Shoptype(New DataSet).Tables("ShopType").Select("ShopTypeCode = 'prdSH1'")(0)
        ' With no DiscSeqHeader row yet, the lookup gives an empty DiscSeq and Approved 0 rather
        ' than nulls.
        Assert.Equal("", look("DiscSeq"))
        Assert.Equal(0, CInt(look("Approved")))
        Exec("INSERT INTO DiscSeqHeader(DiscSeq, DiscType, Approved) VALUES('prdSH1', 'SH', 1)")
        look = st.Lookup_Shoptype(New DataSet).Tables("ShopType").Select("ShopTypeCode = 'prdSH1'")(0)
        Assert.Equal("prdSH1", look("DiscSeq"))
        Assert.Equal(1, CInt(look("Approved")))
        Assert.True(st.Get_Approved("prdSH1"))

        Assert.Equal(1, CInt(st.DeleteShopType("prdSH1")))
        Assert.False(st.Exist_ShopType("prdSH1"))
    End Sub

    <Fact>
    Public Sub ShopType_rules_trimmed_existence_and_import_variants()
        Exec("DELETE FROM ShopType WHERE ShopTypeCode = 'prdSH2'")
        Dim st As New ShopType
        Assert.True(st.AddShopType_Import(Shop("prdSH2", "Grocery")))
        Assert.False(st.AddShopType_Import(Shop("prdSH2", "Grocery")))
        Assert.Contains("Duplicate entry", st.ERR)
        ' The surrounding spaces must be trimmed for this lookup to find prdSH2.
        Assert.True(st.Exist_ShopType(" prdSH2 "))
        Dim renamed As New ShopType.ShopTypeType With {.ShopTypeCode = "prdSH2", .ShopTypeName = "Grocery 2", .DiscSeq = "X"}
        ' The import edit renames the shop type but keeps DiscSeq D1, so the DiscSeq of "X" in the
        ' record is not written.
        Assert.True(st.EditShopType_Import(renamed))
        Assert.Equal("Grocery 2", st.GetShopTypeName("prdSH2"))
        Assert.Equal("D1", st.GetDiscSeq("prdSH2"))
        renamed.ShopTypeName = "Grocery 3"
        Assert.Equal(1, CInt(st.EditShopTypeForImport(renamed)))
        Assert.False(st.EditShopType_Import(Shop("prdSH9", "None")))
        ' UpdateDiscSeq on a missing code reports 0 rows.
        Assert.Equal(0, CInt(st.UpdateDiscSeq("prdSH9", "D2")))
        ' Deleting a missing code through the import path still returns True.
        Assert.True(st.DeleteShopType_Import("prdSH9"))
        Assert.True(st.DeleteShopType_Import("prdSH2"))
        Assert.False(st.Exist_ShopType("prdSH2"))
    End Sub

    <Fact>
    Public Sub DocumentType_add_check_update_and_import()
        Exec("DELETE FROM DocumentType WHERE DocumentTypeCode IN ('prdD1', 'prdD2')")
        ' The result is discarded here so that the final assertion sees only dialogs raised by the
        ' calls in between.
        Dialogs.Shown()
        Dim dt As New DocumentType
        Dim rec As New DocumentType.DocumentTypeType With {.DocumentTypeCode = "prdD1", .DocumentTypeName = "Invoice", .WHSRef = "W1"}
        Assert.True(dt.AddDocumentType(rec))
        Assert.True(dt.IsExistDocumentType("prdD1"))
        Assert.False(dt.IsExistDocumentType("prdD9"))
        rec.DocumentTypeName = "Tax invoice" : rec.WHSRef = "W2"
        Assert.True(dt.Update_DocumentType(rec))
        Dim row As DataRow = Query("SELECT * FROM DocumentType WHERE DocumentTypeCode = 'prdD1'").Rows(0)
        Assert.Equal("Tax invoice", row("DocumentTypeName"))
        Assert.Equal("W2", row("WHSRef"))
        ' Updating a code that has no row returns False, and adding an existing code also returns
        ' False.
        Assert.False(dt.Update_DocumentType(New DocumentType.DocumentTypeType With {.DocumentTypeCode = "prdD9"}))
        Assert.False(dt.AddDocumentType(rec))
        Assert.True(dt.AddDocumentType_Import(New DocumentType.DocumentTypeType With {.DocumentTypeCode = "prdD2", .DocumentTypeName = "Return"}))
        Assert.False(dt.AddDocumentType_Import(rec))
        ' None of the failed add or update calls above may show a dialog.
        Assert.Empty(Dialogs.Shown())
    End Sub

    ''' <summary>
    ''' Replaces the RunningNumber row with ten-character formats (prefix plus eight zeros) and
    ''' counters ending 9, 19 and so on, so each type's next number is recognisable. Only the
    ''' purchase order format is six characters. The to-van counter is a parameter so that a test
    ''' can leave it blank.
    ''' </summary>
    Private Shared Sub SetNumbers(ByVal toVanNo As String)
        Exec("DELETE FROM RunningNumber",
            "INSERT INTO RunningNumber(ToVanFormat, ToVanNo, ReturnFormat, ReturnNo, TrnFormat, TrnNo, CnFormat, CnNo, AdjustFormat, AdjustNo," &
            " AdjTakeFormat, AdjTakeNo, ReceivedSuppFormat, ReceivedSuppNo, ReturnSuppFormat, ReturnSuppNo, InvoiceFormat, InvoiceNo, POFormat, PONo)" &
            " VALUES('TV00000000', '" & toVanNo & "', 'RT00000000', 'RT00000009', 'TR00000000', 'TR00000019', 'CN00000000', 'CN00000029'," &
            " 'AD00000000', 'AD00000039', 'AT00000000', 'AT00000049', 'RS00000000', 'RS00000059', 'RR00000000', 'RR00000069'," &
            " 'IV00000000', 'IV00000079', 'PO0000', 'PO0089')")
    End Sub

    <Fact>
    Public Sub DocNumber_generates_updates_and_reads_the_running_number()
        SetNumbers("TV00000041")
        Dim dn As New DocNumber
        ' From TV00000041, asking for one step forward gives TV00000042; the stored counter is
        ' unchanged until UpdateDocNo is called.
        Dim nextNo As String = dn.GenDocNo(DocNumber.TransactionType.ToVanType, True, 1)
        Assert.Equal("TV00000042", nextNo)
        Assert.Equal(1, CInt(dn.UpdateDocNo(nextNo, DocNumber.TransactionType.ToVanType)))
        Assert.Equal("TV00000042", dn.GetLastDocNo(DocNumber.TransactionType.ToVanType))
        ' After 42 is stored, a step of 2 gives 44. With False the test expects 41, one below the
        ' stored 42.
        Assert.Equal("TV00000044", dn.GenDocNo(DocNumber.TransactionType.ToVanType, True, 2))
        Assert.Equal("TV00000041", dn.GenDocNo(DocNumber.TransactionType.ToVanType, False, 1))
        ' The counter update is expected to be written to UserLog with its SQL text and Modified =
        ' 1.
        Assert.True(CInt(Scalar("SELECT COUNT(*) FROM UserLog WHERE Modified = 1 AND CmdText = ' UPDATE RunningNumber SET ToVanNo = ''TV00000042'''")) > 0)
    End Sub

    <Fact>
    Public Sub DocNumber_keeps_each_document_type_on_its_own_number()
        SetNumbers("TV00000041")
        Dim dn As New DocNumber
        Dim expected As New Dictionary(Of DocNumber.TransactionType, String) From {
            {DocNumber.TransactionType.ReturnType, "RT00000010"}, {DocNumber.TransactionType.TransferType, "TR00000020"},
            {DocNumber.TransactionType.CreditNoteType, "CN00000030"}, {DocNumber.TransactionType.AdjustStockType, "AD00000040"},
            {DocNumber.TransactionType.AdjustByTake, "AT00000050"}, {DocNumber.TransactionType.Received_Supplier, "RS00000060"},
            {DocNumber.TransactionType.Return_Supplier, "RR00000070"}, {DocNumber.TransactionType.CreateFromOrderBooking, "IV00000080"},
            {DocNumber.TransactionType.CreatePO, "PO00000090"}}
        ' Each type must advance its own counter by one and then store it, so a mix-up between
        ' counter columns would give a wrong value for some pair.
        For Each pair As KeyValuePair(Of DocNumber.TransactionType, String) In expected
            Assert.Equal(pair.Value, dn.GenDocNo(pair.Key, True, 1))
            Assert.Equal(1, CInt(dn.UpdateDocNo(pair.Value, pair.Key)))
        Next
        ' CreateCN shares the credit-note counter, so it follows CN00000030 with CN00000031.
        Assert.Equal("CN00000031", dn.GenDocNo(DocNumber.TransactionType.CreateCN, True, 1))
        ' The purchase order number is expected in ten-character form, PO00000090, even though its
        ' format was set as PO0000.
        Assert.Equal("PO00000090", Scalar("SELECT PONo FROM RunningNumber"))
        Assert.Equal("PO00000090", dn.GetLastDocNo(DocNumber.TransactionType.CreatePO))
        Assert.Equal("TV00000041", dn.GetLastDocNo(DocNumber.TransactionType.ToVanType))
        Assert.Equal("AT00000050", dn.GetLastDocNo(DocNumber.TransactionType.AdjustByTake))
        ' The import update writes the given number directly, not the next one.
        Assert.Equal(1, CInt(dn.UpdateDocNo_Import("RS00000061", DocNumber.TransactionType.Received_Supplier)))
        Assert.Equal("RS00000061", Scalar("SELECT ReceivedSuppNo FROM RunningNumber"))
        ' SalesType has no counter in this row, and the update is expected to affect no row.
        Assert.True(dn.UpdateDocNo("X", DocNumber.TransactionType.SalesType) < 1)

        ' A number still blank is reported; a format without zeros cannot be numbered.
        Assert.False(dn.Exist_DocNumber_NotSet())
        SetNumbers("")
        ' A blank to-van counter is what makes Exist_DocNumber_NotSet report True.
        Assert.True(dn.Exist_DocNumber_NotSet())
        Exec("UPDATE RunningNumber SET POFormat = 'PO'")
        Dialogs.Shown()
        ' A format with no zeros gives an empty number and shows exactly one dialog, named
        ' GenDocNo.
        Assert.Equal("", dn.GenDocNo(DocNumber.TransactionType.CreatePO, True, 1))
        Assert.Equal({"GenDocNo"}, Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub TripSchedule_of_one_group_shows_its_visit_dates_day_first()
        Exec("DELETE FROM TripSchedule WHERE SalesNo = 'prdS2'", "INSERT INTO TripSchedule(SalesNo, GroupCode, VisitDate)" &
            " VALUES('prdS2', 'prdT7', '2024-03-11'), ('prdS2', 'prdT7', '2024-03-04'), ('prdS2', 'prdT8', '2024-03-05')")
        ' The group filter drops the prdT8 visit, and the two prdT7 dates come back oldest first
        ' in day/month/year form.
        Assert.Equal({"04/03/2024", "11/03/2024"}, Col(New TripSchedule().GetTripSchedule("prdS2", "prdT7"), "VisitDateDisplay"))
    End Sub

    <Fact>
    Public Sub DocNumber_starts_a_blank_number_with_the_prefix_of_its_format()
        SetNumbers("TV00000041")
        Exec("UPDATE RunningNumber SET ReturnNo = ''")
        ' A blank counter starts at 1, padded into the ReturnFormat prefix and zeros, giving
        ' RT00000001.
        Assert.Equal("RT00000001", New DocNumber().GenDocNo(DocNumber.TransactionType.ReturnType, True, 1))
    End Sub
End Class
