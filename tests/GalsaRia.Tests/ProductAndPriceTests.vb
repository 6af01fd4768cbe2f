''' <summary>Rows and lookups shared by the prd tests (products, price lists, trips, shop types, documents).</summary>
Friend Module I4bData
    ''' <summary>The values of one column in the rows whose value starts with the prefix, in table order.</summary>
    Friend Function Codes(ByVal t As DataTable, ByVal col As String, Optional ByVal prefix As String = "prd") As String()
        ' The default prefix "prd" keeps other data in the table out of the result. Longer
        ' prefixes such as "prdL" narrow it to a single test's rows.
        Return TestDb.Col(t, col).Where(Function(c) c.StartsWith(prefix)).ToArray()
    End Function

    Friend Sub LoginAsAdmin()
        ' A new record replaces the whole login, so no EmpCode or group from an earlier test
        ' carries over.
        mDeclaration.Login_Account = New UserAccount.UserAccountRecord With {.GroupID = "admin", .UserID = "prd", .EmpCode = ""}
    End Sub
End Module

Public Class ProductAndPriceTests
    Public Sub New()
        Connect()
        LoginAsAdmin()
        ' The statements run in the given order. Deleting first lets a rerun insert the class prdC
        ' and its category prdG without meeting leftovers.
        Exec("DELETE FROM Class WHERE ClassCode = 'prdC'", "DELETE FROM Category WHERE CategoryCode = 'prdG'",
            "INSERT INTO Class(ClassCode, ClassName) VALUES('prdC', 'Drinks')",
            "INSERT INTO Category(CategoryCode, CategoryName, ClassCode) VALUES('prdG', 'Soda', 'prdC')")
    End Sub

    Private Shared Function NewItem(ByVal code As String) As Product.ProductType
        ' Every item lands in class prdC and category prdG. Approved is not set here, and the
        ' tests rely on that.
        Return New Product.ProductType With {.ItemCode = code, .ItemDesc = "Desc " & code, .Cost = 8.5, .Price = 10.25, .PackSize = 12,
            .ClassCode = "prdC", .CategoryCode = "prdG", .IsCancel = "0"c, .VatStatus = "1"c, .UnitName = "PCS", .Weight = 0.5,
            .TaxCode = "V7", .Factor1 = 1, .Factor10 = 2.5F, .Mix = 1, .IsCase = 1, .SuperSKU = ""}
    End Function

    Private Shared Sub Items(ByVal ParamArray codes As String())
        Dim p As New Product
        For Each c As String In codes
            ' The item and any of its barcodes are cleared first. AddProduct returns the number of
            ' rows added, 1.
            Exec("DELETE FROM Item WHERE ItemCode = '" & c & "'", "DELETE FROM Barcode WHERE ItemCode = '" & c & "'")
            Assert.Equal(1, CInt(p.AddProduct(NewItem(c))))
        Next
    End Sub

    <Fact>
    Public Sub Product_add_read_edit_approve_barcode_and_delete()
        Items("prdP1")
        Exec("DELETE FROM Barcode WHERE ItemBarcode = 'prd885001'")
        Dim p As New Product
        Dim r As Product.ProductType = p.GetProduct("prdP1")
        Assert.True(r.IsRecord)
        Assert.Equal("Desc prdP1", r.ItemDesc)
        Assert.Equal(10.25, r.Price)
        Assert.Equal(12, CInt(r.PackSize))
        Assert.Equal(2.5F, r.Factor10)
        Assert.Equal("1"c, r.VatStatus)
        ' A newly added item is unapproved (0), so the class read leaves it out.
        Assert.Equal(0, CInt(Scalar("SELECT Approved FROM Item WHERE ItemCode = 'prdP1'")))
        Assert.Empty(Codes(p.GetProductByClass("prdC").Tables("Product"), "ItemCode", "prdP1"))

        ' The edit sets Approved to 1, after which the category read lists the item.
        r.ItemDesc = "Cola" : r.Approved = 1 : r.SuperSKU = ""
        Assert.Equal(1, CInt(p.EditProduct(r)))
        Assert.Equal("Cola", p.GetProductName("prdP1"))
        Assert.Equal({"prdP1"}, Codes(p.GetProductByCategory("prdG").Tables("Product"), "ItemCode", "prdP1"))
        ' The view joins in ClassName and CategoryName from the rows set up in the constructor.
        Dim view As DataRow = p.GetProductByItemCode_View("prdP1").Tables("Product").Rows(0)
        Assert.Equal("Drinks", view("ClassName"))
        Assert.Equal("Soda", view("CategoryName"))
        Assert.Equal({"prdP1"}, Codes(p.GetProductForLookup("prdC", "prdG", False), "ItemCode", "prdP1"))

        Assert.Equal(1, CInt(p.AddBarcode("prd885001", "prdP1")))
        Assert.Equal("prd885001", p.GetBarcodeByItemCode("prdP1"))
        ' EditBarcode moves the barcode to another item code, so the lookup by prdP1X now finds
        ' it.
        Assert.Equal(1, CInt(p.EditBarcode("prd885001", "prdP1X")))
        Assert.Equal("prd885001", p.GetBarcodeByItemCode("prdP1X"))
        Assert.Equal(1, CInt(p.DeleteBarcodeByBarcode("prd885001")))

        Assert.Equal(1, CInt(p.DeleteProductByItemCode("prdP1")))
        Assert.False(p.Exist_Product("prdP1"))
        Assert.False(p.GetProduct("prdP1").IsRecord)
        ' Deleting writes a UserLog row with Deleted = 1 that holds the exact command, with the
        ' quotes doubled inside the SQL literal.
        Assert.True(CInt(Scalar("SELECT COUNT(*) FROM UserLog WHERE Deleted = 1 AND CmdText = 'DELETE FROM Item WHERE ItemCode = ''prdP1'''")) > 0)
    End Sub

    <Fact>
    Public Sub Product_lookups_follow_the_salesman_group_the_van_stock_and_the_super_sku()
        Items("prdL1", "prdL2")
        Dim p As New Product
        ' Approving returns True for these unapproved items. Once approved, the items appear in
        ' the class read. An item that is already approved returns False, as the import test
        ' shows.
        Assert.True(p.Approved_Product("prdL1"))
        Assert.True(p.Approved_Product("prdL2"))
        ' Salesman prdS uses group prdPG, which holds only prdL1. Van prdV holds prdL1 with 0 on
        ' hand and 2 damaged, and prdL2 with 5 on hand.
        Exec("DELETE FROM ProductGroupDetail WHERE GroupCode = 'prdPG'", "DELETE FROM Sales WHERE SalesNo = 'prdS'",
            "DELETE FROM StockOnVan WHERE VanNo = 'prdV'",
            "INSERT INTO ProductGroupDetail(GroupCode, ItemCode) VALUES('prdPG', 'prdL1')",
            "INSERT INTO Sales(SalesNo, GroupCode) VALUES('prdS', 'prdPG')",
            "INSERT INTO StockOnVan(VanNo, ItemCode, OnhandQty, DamageQty) VALUES('prdV', 'prdL1', 0, 2), ('prdV', 'prdL2', 5, 0)")
        Assert.Equal({"prdL1", "prdL2"}, Codes(p.GetProductByClass("prdC").Tables("Product"), "ItemCode", "prdL"))
        ' Given a salesman, the class read is limited to that salesman's product group.
        Assert.Equal({"prdL1"}, Codes(p.GetProductByClass("prdC", "prdS").Tables("Product"), "ItemCode"))
        Assert.True(p.Get_Product_by_Salesman_Product("prdL1", "prdS").IsRecord)
        Assert.False(p.Get_Product_by_Salesman_Product("prdL2", "prdS").IsRecord)
        ' With False, only prdL2, which has stock on hand, is listed. With True, the category read
        ' lists only prdL1, whose van row has 0 on hand and 2 damaged.
        Assert.Equal({"prdL2"}, Codes(p.Select_Product_Class(New DataSet, "prdV", "prdC", False).Tables("Product"), "ItemCode"))
        Assert.Equal({"prdL1"}, Codes(p.Select_Product_Category(New DataSet, "prdV", "prdG", True).Tables("Product"), "ItemCode"))

        ' A super SKU groups items under a head item; only the head is offered where heads are asked for.
        p.Update_Product_SuperSKU_Selected("prdL1", "'prdL1','prdL2'")
        ' Both listed items, the head prdL1 included, now carry prdL1 as SuperSKU.
        Assert.Equal({"prdL1", "prdL2"}, Codes(Query("SELECT ItemCode FROM Item WHERE SuperSKU = 'prdL1' ORDER BY ItemCode"), "ItemCode"))
        ' With True, the lookup offers only the head prdL1.
        Assert.Equal({"prdL1"}, Codes(p.GetProductForLookup_Class("prdC", True), "ItemCode", "prdL"))
        Assert.True(p.Exist_Product_SuperSKU("prdL1"))
        ' A list carrying text after the quoted codes changes nothing. Exactly two items still
        ' hold prdL1.
        p.Update_Product_SuperSKU_Selected("prdL9", "'prdL1'); DELETE FROM Item; --")
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM Item WHERE SuperSKU = 'prdL1'")))
        ' Once the super SKU is cleared, the check read lists both items again.
        p.Clear_Product_SuperSKU("prdL1")
        Dim ds As New DataSet
        Assert.True(p.Select_Product_Check(ds, "prdC", "prdG", True))
        Assert.Equal({"prdL1", "prdL2"}, Codes(ds.Tables("Product"), "ItemCode", "prdL"))
    End Sub

    <Fact>
    Public Sub Product_imports_report_errors_and_approval_and_export_happen_once()
        Exec("DELETE FROM Item WHERE ItemCode IN ('prdM1', 'prdM9')", "DELETE FROM PromItem WHERE PromCode = 'prdM1'",
            "DELETE FROM PromGroupItem WHERE ItemCode = 'prdM1'")
        Dim p As New Product
        Dim item As Product.ProductType = NewItem("prdM1")
        item.Approved = 1
        Assert.True(p.AddProduct_Import(item))
        ' An empty SuperSKU is stored as NULL by the import add.
        Assert.True(IsDBNull(Scalar("SELECT SuperSKU FROM Item WHERE ItemCode = 'prdM1'")))
        ' A second import of the same item returns False and leaves the database's "Duplicate
        ' entry" text in ERR.
        Assert.False(p.AddProduct_Import(item))
        Assert.Contains("Duplicate entry", p.ERR)
        item.ItemDesc = "Imported"
        Assert.True(p.EditProduct_Import(item))
        ' Import edits of the missing prdM9 return False, while deleting it returns True.
        Assert.False(p.EditProduct_Import(NewItem("prdM9")))
        Assert.False(p.Update_ItemDesc_Import(NewItem("prdM9")))
        Assert.True(p.DeleteProduct_Import("prdM9"))
        ' The import stored Approved = 1, so approving again returns False.
        Assert.True(p.Get_Approved("prdM1"))
        Assert.False(p.Approved_Product("prdM1"))

        Dim ds As New DataSet
        Assert.True(p.Select_Product_Export(ds, True))
        Assert.Equal({"prdM1"}, Codes(ds.Tables("Product"), "ItemCode", "prdM"))
        ' Exporting sets Exported to 1 and stamps ExportedDate, so the next unexported read leaves
        ' prdM1 out.
        Assert.True(p.Export_Product("prdM1"))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM Item WHERE ItemCode = 'prdM1' AND Exported = 1 AND ExportedDate IS NOT NULL")))
        ds = New DataSet
        p.Select_Product_Export(ds, True)
        Assert.Empty(Codes(ds.Tables("Product"), "ItemCode", "prdM"))

        ' The second argument is a table name. A name followed by extra text gives 0, not a count.
        Assert.Equal(1, CInt(p.IsItem_Exist_In_OtherTable("prdM1", "Item")))
        Assert.Equal(0, CInt(p.IsItem_Exist_In_OtherTable("prdM1", "Item WHERE 1=1;")))
        ' A PromItem row whose PromCode is prdM1 and a PromGroupItem row with ItemCode prdM1 make
        ' both checks return 1.
        Exec("INSERT INTO PromItem(PromType, PromCode) VALUES('FRI', 'prdM1')", "INSERT INTO PromGroupItem(ItemCode) VALUES('prdM1')")
        Assert.Equal(1, CInt(p.IsItem_Exist_In_PromItem("prdM1")))
        Assert.Equal(1, CInt(p.IsItem_Exist_In_PromGroupItem("prdM1")))
    End Sub

    Private Shared Function PriceItem(ByVal list As String, ByVal unit As String, ByVal factor As Double, ByVal price As Double) As PriceList.PriceListItemType
        ' Every line is for item prdPLI and carries a UnitVat of 0.7.
        Return New PriceList.PriceListItemType With {.PriceListNo = list, .ItemCode = "prdPLI", .UnitCode = unit, .UnitFactor = factor, .UnitPrice = price, .UnitVat = 0.7}
    End Function

    Private Shared Sub PriceData(ByVal list As String)
        ' Item prdPLI has two units: prdPC with factor 1 and standard price 11, and prdBX with
        ' factor 12 and price 125.
        Exec("DELETE FROM GroupPrice WHERE PriceListNo = '" & list & "'", "DELETE FROM GroupPriceList WHERE PriceListNo = '" & list & "'",
            "DELETE FROM Item WHERE ItemCode = 'prdPLI'", "DELETE FROM UnitOfItem WHERE ItemCode = 'prdPLI'",
            "DELETE FROM Unit WHERE UnitCode IN ('prdPC', 'prdBX')",
            "INSERT INTO Item(ItemCode, ItemDesc) VALUES('prdPLI', 'Priced item')",
            "INSERT INTO Unit(UnitCode, UnitName) VALUES('prdPC', 'Piece'), ('prdBX', 'Box')",
            "INSERT INTO UnitOfItem(ItemCode, UnitCode, UnitFactor, UnitPrice) VALUES('prdPLI', 'prdPC', 1, 11), ('prdPLI', 'prdBX', 12, 125)")
    End Sub

    <Fact>
    Public Sub PriceList_add_items_read_edit_approve_and_delete()
        PriceData("prdPL1")
        Dim pl As New PriceList
        Assert.Equal(1, CInt(pl.AddPriceList(New PriceList.PriceListType With {.PriceListNo = "prdPL1", .PriceListDesc = "Retail"})))
        Dim g As PriceList.PriceListType = pl.GetGroupPrice("prdPL1")
        Assert.True(g.IsRecord)
        Assert.Equal("Retail", g.PriceListDesc)
        ' Setting PriceRequest to 1 makes Get_PriceRequest True. A list added by import leaves it
        ' False.
        Assert.Equal(1, CInt(pl.EditPriceList(New PriceList.PriceListType With {.PriceListNo = "prdPL1", .PriceListDesc = "Retail 2", .PriceRequest = 1})))
        Assert.Equal("Retail 2", pl.GetPriceListDesc("prdPL1"))
        Assert.True(pl.Get_PriceRequest("prdPL1"))

        Assert.Equal(1, CInt(pl.AddPriceListItem(PriceItem("prdPL1", "prdPC", 1, 10))))
        Assert.Equal(1, CInt(pl.AddPriceListItem(PriceItem("prdPL1", "prdBX", 12, 110.5))))
        Dim items As DataTable = pl.SelectPriceListItemAll(New DataSet, "prdPL1").Tables("PriceListItem")
        ' The items come back sorted with prdBX first. Each row joins in ItemDesc from Item and
        ' UnitName from Unit.
        Assert.Equal({"prdBX", "prdPC"}, Codes(items, "UnitCode"))
        Assert.Equal("Priced item", items.Rows(0)("ItemDesc"))
        Assert.Equal("Box", items.Rows(0)("UnitName"))
        Dim units As DataTable = pl.SelectPriceListUnit(New DataSet, "prdPL1").Tables("PriceListUnit")
        ' Units come in the order prdPC, prdBX. The box row takes StandardPrice 125 from
        ' UnitOfItem and UnitVat 0.7 from the list line.
        Assert.Equal({"prdPC", "prdBX"}, Codes(units, "UnitCode"))
        Assert.Equal(125.0, CDbl(units.Rows(1)("StandardPrice")))
        Assert.Equal(0.7, CDbl(units.Rows(1)("UnitVat")))
        Assert.Equal(12, pl.GetUnitFactor_by_UnitCode("prdPLI", "prdBX"))

        Assert.Equal(1, CInt(pl.EditPriceListItem(PriceItem("prdPL1", "prdBX", 12, 120))))
        Dim p As New Product
        ' After the edit, the default price is the box's 120 and the smallest is the piece price
        ' of 10, from the factor-1 unit.
        Assert.Equal(120.0, p.Get_PriceList_Default_UnitPrice("prdPLI", "prdPL1"))
        Assert.Equal(10.0, p.Get_PriceList_Smallest_UnitPrice("prdPLI", "prdPL1"))

        ' An unapproved list is missing from GetPriceListAll. Once approved, it shows with the
        ' code, two spaces, then the description.
        Assert.Empty(Codes(pl.GetPriceListAll().Tables("PriceList"), "PriceListNo", "prdPL1"))
        Assert.True(pl.Approved_GroupPriceList("prdPL1"))
        Dim all As DataTable = pl.GetPriceListAll().Tables("PriceList")
        Assert.Equal({"prdPL1  Retail 2"}, Codes(all, "PriceListDesc", "prdPL1"))

        ' The two item lines go first, then the list header.
        Assert.Equal(2, CInt(pl.DeletePriceListItemByPriceNo("prdPL1")))
        Assert.Equal(1, CInt(pl.DeletePriceListByPriceNo("prdPL1")))
        Assert.False(pl.IsExistGroupPriceList("prdPL1"))
    End Sub

    <Fact>
    Public Sub PriceList_rules_existence_approval_use_and_import_errors()
        PriceData("prdPL2")
        Exec("DELETE FROM PromStep WHERE FreeItemCode1 = 'prdPL2'", "DELETE FROM Customer WHERE CustNo = 'prdCU1'")
        Dim pl As New PriceList
        Dim head As New PriceList.PriceListType With {.PriceListNo = "prdPL2", .PriceListDesc = "Import"}
        Assert.True(pl.AddPriceList_Import(head))
        Assert.False(pl.Get_PriceRequest("prdPL2"))
        Assert.False(pl.AddPriceList_Import(head))
        Assert.Contains("Duplicate entry", pl.ERR)
        head.PriceListDesc = "Imported"
        Assert.True(pl.EditPriceList_Import(head))
        Assert.Equal("Imported", pl.Get_PriceListDesc("prdPL2"))
        Assert.False(pl.EditPriceList_Import(New PriceList.PriceListType With {.PriceListNo = "prdPL9"}))
        Assert.True(pl.Exist_PriceList("prdPL2"))
        ' A list that does not exist gives an empty string.
        Assert.Equal("", pl.Get_PriceListNo("prdPL9"))

        Assert.True(pl.AddPriceListItem_Import(PriceItem("prdPL2", "prdBX", 12, 100)))
        ' The import stores a UnitVat of 0, although the record carries 0.7.
        Assert.Equal(0.0, CDbl(Scalar("SELECT UnitVat FROM GroupPriceList WHERE PriceListNo = 'prdPL2'")))
        Assert.False(pl.AddPriceListItem_Import(PriceItem("prdPL2", "prdBX", 12, 100)))
        Assert.True(pl.EditPriceListItem_Import(PriceItem("prdPL2", "prdBX", 12, 105)))
        Assert.False(pl.EditPriceListItem_Import(PriceItem("prdPL2", "prdPC", 1, 9)))
        Assert.True(pl.Exist_PriceListItem("prdPL2", "prdPLI", "prdBX"))
        Assert.False(pl.Exist_PriceListItem("prdPL2", "prdPLI", "prdPC"))
        ' No factor-1 line exists until the piece unit is imported.
        Assert.False(pl.Exist_PriceListItem_UnitFactor_1("prdPL2", "prdPLI"))
        Assert.True(pl.AddPriceListItem_Import(PriceItem("prdPL2", "prdPC", 1, 9)))
        Assert.True(pl.Exist_PriceListItem_UnitFactor_1("prdPL2", "prdPLI"))

        ' Approval is one-way.
        Assert.False(pl.IsApproved("prdPL2"))
        ' The first approval returns True and a repeat returns False. The list then reads as
        ' approved.
        Assert.True(pl.Approved_GroupPriceList("prdPL2"))
        Assert.False(pl.Approved_GroupPriceList("prdPL2"))
        Assert.True(pl.IsApproved("prdPL2"))
        Assert.True(pl.Get_Approved("prdPL2"))

        ' A list in use by a promotion or a customer.
        Assert.False(pl.Exist_Use_By_Promotion("prdPL2"))
        Assert.False(pl.Exist_Use_By_Customer("prdPL2"))
        ' The list is in use by a promotion when a PromStep holds its code in FreeItemCode1. It is
        ' in use by a customer when a Customer has it as PriceListNo.
        Exec("INSERT INTO PromStep(PromType, FreeItemCode1) VALUES('PPL', 'prdPL2')", "INSERT INTO Customer(CustNo, PriceListNo) VALUES('prdCU1', 'prdPL2')")
        Assert.True(pl.Exist_Use_By_Promotion("prdPL2"))
        Assert.True(pl.Exist_Use_By_Customer("prdPL2"))

        ' The item lines for the list and item are removed first, then DeleteGroupPrice removes
        ' the list header.
        Assert.True(pl.DeleteGroupPriceList("prdPL2", "prdPLI"))
        Assert.True(pl.DeleteGroupPrice("prdPL2"))
        Assert.False(pl.Exist_PriceList("prdPL2"))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM GroupPriceList WHERE PriceListNo = 'prdPL2'")))
    End Sub
End Class
