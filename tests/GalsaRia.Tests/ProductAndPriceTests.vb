''' <summary>Rows and lookups shared by the i4b tests (products, price lists, trips, shop types, documents).</summary>
Friend Module I4bData
    ''' <summary>The values of one column in the rows whose value starts with the prefix, in table order.</summary>
    Friend Function Codes(ByVal t As DataTable, ByVal col As String, Optional ByVal prefix As String = "i4b") As String()
        Return TestDb.Col(t, col).Where(Function(c) c.StartsWith(prefix)).ToArray()
    End Function

    Friend Sub LoginAsAdmin()
        mDeclaration.Login_Account = New UserAccount.UserAccountRecord With {.GroupID = "admin", .UserID = "i4b", .EmpCode = ""}
    End Sub
End Module

Public Class ProductAndPriceTests
    Public Sub New()
        Connect()
        LoginAsAdmin()
        Exec("DELETE FROM Class WHERE ClassCode = 'i4bC'", "DELETE FROM Category WHERE CategoryCode = 'i4bG'",
            "INSERT INTO Class(ClassCode, ClassName) VALUES('i4bC', 'Drinks')",
            "INSERT INTO Category(CategoryCode, CategoryName, ClassCode) VALUES('i4bG', 'Soda', 'i4bC')")
    End Sub

    Private Shared Function NewItem(ByVal code As String) As Product.ProductType
        Return New Product.ProductType With {.ItemCode = code, .ItemDesc = "Desc " & code, .Cost = 8.5, .Price = 10.25, .PackSize = 12,
            .ClassCode = "i4bC", .CategoryCode = "i4bG", .IsCancel = "0"c, .VatStatus = "1"c, .UnitName = "PCS", .Weight = 0.5,
            .TaxCode = "V7", .Factor1 = 1, .Factor10 = 2.5F, .Mix = 1, .IsCase = 1, .SuperSKU = ""}
    End Function

    Private Shared Sub Items(ByVal ParamArray codes As String())
        Dim p As New Product
        For Each c As String In codes
            Exec("DELETE FROM Item WHERE ItemCode = '" & c & "'", "DELETE FROM Barcode WHERE ItemCode = '" & c & "'")
            Assert.Equal(1, CInt(p.AddProduct(NewItem(c))))
        Next
    End Sub

    <Fact>
    Public Sub Product_add_read_edit_approve_barcode_and_delete()
        Items("i4bP1")
        Exec("DELETE FROM Barcode WHERE ItemBarcode = 'i4b885001'")
        Dim p As New Product
        Dim r As Product.ProductType = p.GetProduct("i4bP1")
        Assert.True(r.IsRecord)
        Assert.Equal("Desc i4bP1", r.ItemDesc)
        Assert.Equal(10.25, r.Price)
        Assert.Equal(12, CInt(r.PackSize))
        Assert.Equal(2.5F, r.Factor10)
        Assert.Equal("1"c, r.VatStatus)
        Assert.Equal(0, CInt(Scalar("SELECT Approved FROM Item WHERE ItemCode = 'i4bP1'")))
        Assert.Empty(Codes(p.GetProductByClass("i4bC").Tables("Product"), "ItemCode", "i4bP1"))

        r.ItemDesc = "Cola" : r.Approved = 1 : r.SuperSKU = ""
        Assert.Equal(1, CInt(p.EditProduct(r)))
        Assert.Equal("Cola", p.GetProductName("i4bP1"))
        Assert.Equal({"i4bP1"}, Codes(p.GetProductByCategory("i4bG").Tables("Product"), "ItemCode", "i4bP1"))
        Dim view As DataRow = p.GetProductByItemCode_View("i4bP1").Tables("Product").Rows(0)
        Assert.Equal("Drinks", view("ClassName"))
        Assert.Equal("Soda", view("CategoryName"))
        Assert.Equal({"i4bP1"}, Codes(p.GetProductForLookup("i4bC", "i4bG", False), "ItemCode", "i4bP1"))

        Assert.Equal(1, CInt(p.AddBarcode("i4b885001", "i4bP1")))
        Assert.Equal("i4b885001", p.GetBarcodeByItemCode("i4bP1"))
        Assert.Equal(1, CInt(p.EditBarcode("i4b885001", "i4bP1X")))
        Assert.Equal("i4b885001", p.GetBarcodeByItemCode("i4bP1X"))
        Assert.Equal(1, CInt(p.DeleteBarcodeByBarcode("i4b885001")))

        Assert.Equal(1, CInt(p.DeleteProductByItemCode("i4bP1")))
        Assert.False(p.Exist_Product("i4bP1"))
        Assert.False(p.GetProduct("i4bP1").IsRecord)
        Assert.True(CInt(Scalar("SELECT COUNT(*) FROM UserLog WHERE Deleted = 1 AND CmdText = 'DELETE FROM Item WHERE ItemCode = ''i4bP1'''")) > 0)
    End Sub

    <Fact>
    Public Sub Product_lookups_follow_the_salesman_group_the_van_stock_and_the_super_sku()
        Items("i4bL1", "i4bL2")
        Dim p As New Product
        Assert.True(p.Approved_Product("i4bL1"))
        Assert.True(p.Approved_Product("i4bL2"))
        Exec("DELETE FROM ProductGroupDetail WHERE GroupCode = 'i4bPG'", "DELETE FROM Sales WHERE SalesNo = 'i4bS'",
            "DELETE FROM StockOnVan WHERE VanNo = 'i4bV'",
            "INSERT INTO ProductGroupDetail(GroupCode, ItemCode) VALUES('i4bPG', 'i4bL1')",
            "INSERT INTO Sales(SalesNo, GroupCode) VALUES('i4bS', 'i4bPG')",
            "INSERT INTO StockOnVan(VanNo, ItemCode, OnhandQty, DamageQty) VALUES('i4bV', 'i4bL1', 0, 2), ('i4bV', 'i4bL2', 5, 0)")
        Assert.Equal({"i4bL1", "i4bL2"}, Codes(p.GetProductByClass("i4bC").Tables("Product"), "ItemCode", "i4bL"))
        Assert.Equal({"i4bL1"}, Codes(p.GetProductByClass("i4bC", "i4bS").Tables("Product"), "ItemCode"))
        Assert.True(p.Get_Product_by_Salesman_Product("i4bL1", "i4bS").IsRecord)
        Assert.False(p.Get_Product_by_Salesman_Product("i4bL2", "i4bS").IsRecord)
        Assert.Equal({"i4bL2"}, Codes(p.Select_Product_Class(New DataSet, "i4bV", "i4bC", False).Tables("Product"), "ItemCode"))
        Assert.Equal({"i4bL1"}, Codes(p.Select_Product_Category(New DataSet, "i4bV", "i4bG", True).Tables("Product"), "ItemCode"))

        ' A super SKU groups items under a head item; only the head is offered where heads are asked for.
        p.Update_Product_SuperSKU_Selected("i4bL1", "'i4bL1','i4bL2'")
        Assert.Equal({"i4bL1", "i4bL2"}, Codes(Query("SELECT ItemCode FROM Item WHERE SuperSKU = 'i4bL1' ORDER BY ItemCode"), "ItemCode"))
        Assert.Equal({"i4bL1"}, Codes(p.GetProductForLookup_Class("i4bC", True), "ItemCode", "i4bL"))
        Assert.True(p.Exist_Product_SuperSKU("i4bL1"))
        p.Update_Product_SuperSKU_Selected("i4bL9", "'i4bL1'); DELETE FROM Item; --")
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM Item WHERE SuperSKU = 'i4bL1'")))
        p.Clear_Product_SuperSKU("i4bL1")
        Dim ds As New DataSet
        Assert.True(p.Select_Product_Check(ds, "i4bC", "i4bG", True))
        Assert.Equal({"i4bL1", "i4bL2"}, Codes(ds.Tables("Product"), "ItemCode", "i4bL"))
    End Sub

    <Fact>
    Public Sub Product_imports_report_errors_and_approval_and_export_happen_once()
        Exec("DELETE FROM Item WHERE ItemCode IN ('i4bM1', 'i4bM9')", "DELETE FROM PromItem WHERE PromCode = 'i4bM1'",
            "DELETE FROM PromGroupItem WHERE ItemCode = 'i4bM1'")
        Dim p As New Product
        Dim item As Product.ProductType = NewItem("i4bM1")
        item.Approved = 1
        Assert.True(p.AddProduct_Import(item))
        Assert.True(IsDBNull(Scalar("SELECT SuperSKU FROM Item WHERE ItemCode = 'i4bM1'")))
        Assert.False(p.AddProduct_Import(item))
        Assert.Contains("Duplicate entry", p.ERR)
        item.ItemDesc = "Imported"
        Assert.True(p.EditProduct_Import(item))
        Assert.False(p.EditProduct_Import(NewItem("i4bM9")))
        Assert.False(p.Update_ItemDesc_Import(NewItem("i4bM9")))
        Assert.True(p.DeleteProduct_Import("i4bM9"))
        Assert.True(p.Get_Approved("i4bM1"))
        Assert.False(p.Approved_Product("i4bM1"))

        Dim ds As New DataSet
        Assert.True(p.Select_Product_Export(ds, True))
        Assert.Equal({"i4bM1"}, Codes(ds.Tables("Product"), "ItemCode", "i4bM"))
        Assert.True(p.Export_Product("i4bM1"))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM Item WHERE ItemCode = 'i4bM1' AND Exported = 1 AND ExportedDate IS NOT NULL")))
        ds = New DataSet
        p.Select_Product_Export(ds, True)
        Assert.Empty(Codes(ds.Tables("Product"), "ItemCode", "i4bM"))

        Assert.Equal(1, CInt(p.IsItem_Exist_In_OtherTable("i4bM1", "Item")))
        Assert.Equal(0, CInt(p.IsItem_Exist_In_OtherTable("i4bM1", "Item WHERE 1=1;")))
        Exec("INSERT INTO PromItem(PromType, PromCode) VALUES('FRI', 'i4bM1')", "INSERT INTO PromGroupItem(ItemCode) VALUES('i4bM1')")
        Assert.Equal(1, CInt(p.IsItem_Exist_In_PromItem("i4bM1")))
        Assert.Equal(1, CInt(p.IsItem_Exist_In_PromGroupItem("i4bM1")))
    End Sub

    Private Shared Function PriceItem(ByVal list As String, ByVal unit As String, ByVal factor As Double, ByVal price As Double) As PriceList.PriceListItemType
        Return New PriceList.PriceListItemType With {.PriceListNo = list, .ItemCode = "i4bPLI", .UnitCode = unit, .UnitFactor = factor, .UnitPrice = price, .UnitVat = 0.7}
    End Function

    Private Shared Sub PriceData(ByVal list As String)
        Exec("DELETE FROM GroupPrice WHERE PriceListNo = '" & list & "'", "DELETE FROM GroupPriceList WHERE PriceListNo = '" & list & "'",
            "DELETE FROM Item WHERE ItemCode = 'i4bPLI'", "DELETE FROM UnitOfItem WHERE ItemCode = 'i4bPLI'",
            "DELETE FROM Unit WHERE UnitCode IN ('i4bPC', 'i4bBX')",
            "INSERT INTO Item(ItemCode, ItemDesc) VALUES('i4bPLI', 'Priced item')",
            "INSERT INTO Unit(UnitCode, UnitName) VALUES('i4bPC', 'Piece'), ('i4bBX', 'Box')",
            "INSERT INTO UnitOfItem(ItemCode, UnitCode, UnitFactor, UnitPrice) VALUES('i4bPLI', 'i4bPC', 1, 11), ('i4bPLI', 'i4bBX', 12, 125)")
    End Sub

    <Fact>
    Public Sub PriceList_add_items_read_edit_approve_and_delete()
        PriceData("i4bPL1")
        Dim pl As New PriceList
        Assert.Equal(1, CInt(pl.AddPriceList(New PriceList.PriceListType With {.PriceListNo = "i4bPL1", .PriceListDesc = "Retail"})))
        Dim g As PriceList.PriceListType = pl.GetGroupPrice("i4bPL1")
        Assert.True(g.IsRecord)
        Assert.Equal("Retail", g.PriceListDesc)
        Assert.Equal(1, CInt(pl.EditPriceList(New PriceList.PriceListType With {.PriceListNo = "i4bPL1", .PriceListDesc = "Retail 2", .PriceRequest = 1})))
        Assert.Equal("Retail 2", pl.GetPriceListDesc("i4bPL1"))
        Assert.True(pl.Get_PriceRequest("i4bPL1"))

        Assert.Equal(1, CInt(pl.AddPriceListItem(PriceItem("i4bPL1", "i4bPC", 1, 10))))
        Assert.Equal(1, CInt(pl.AddPriceListItem(PriceItem("i4bPL1", "i4bBX", 12, 110.5))))
        Dim items As DataTable = pl.SelectPriceListItemAll(New DataSet, "i4bPL1").Tables("PriceListItem")
        Assert.Equal({"i4bBX", "i4bPC"}, Codes(items, "UnitCode"))
        Assert.Equal("Priced item", items.Rows(0)("ItemDesc"))
        Assert.Equal("Box", items.Rows(0)("UnitName"))
        Dim units As DataTable = pl.SelectPriceListUnit(New DataSet, "i4bPL1").Tables("PriceListUnit")
        Assert.Equal({"i4bPC", "i4bBX"}, Codes(units, "UnitCode"))
        Assert.Equal(125.0, CDbl(units.Rows(1)("StandardPrice")))
        Assert.Equal(0.7, CDbl(units.Rows(1)("UnitVat")))
        Assert.Equal(12, pl.GetUnitFactor_by_UnitCode("i4bPLI", "i4bBX"))

        Assert.Equal(1, CInt(pl.EditPriceListItem(PriceItem("i4bPL1", "i4bBX", 12, 120))))
        Dim p As New Product
        Assert.Equal(120.0, p.Get_PriceList_Default_UnitPrice("i4bPLI", "i4bPL1"))
        Assert.Equal(10.0, p.Get_PriceList_Smallest_UnitPrice("i4bPLI", "i4bPL1"))

        Assert.Empty(Codes(pl.GetPriceListAll().Tables("PriceList"), "PriceListNo", "i4bPL1"))
        Assert.True(pl.Approved_GroupPriceList("i4bPL1"))
        Dim all As DataTable = pl.GetPriceListAll().Tables("PriceList")
        Assert.Equal({"i4bPL1  Retail 2"}, Codes(all, "PriceListDesc", "i4bPL1"))

        Assert.Equal(2, CInt(pl.DeletePriceListItemByPriceNo("i4bPL1")))
        Assert.Equal(1, CInt(pl.DeletePriceListByPriceNo("i4bPL1")))
        Assert.False(pl.IsExistGroupPriceList("i4bPL1"))
    End Sub

    <Fact>
    Public Sub PriceList_rules_existence_approval_use_and_import_errors()
        PriceData("i4bPL2")
        Exec("DELETE FROM PromStep WHERE FreeItemCode1 = 'i4bPL2'", "DELETE FROM Customer WHERE CustNo = 'i4bCU1'")
        Dim pl As New PriceList
        Dim head As New PriceList.PriceListType With {.PriceListNo = "i4bPL2", .PriceListDesc = "Import"}
        Assert.True(pl.AddPriceList_Import(head))
        Assert.False(pl.Get_PriceRequest("i4bPL2"))
        Assert.False(pl.AddPriceList_Import(head))
        Assert.Contains("Duplicate entry", pl.ERR)
        head.PriceListDesc = "Imported"
        Assert.True(pl.EditPriceList_Import(head))
        Assert.Equal("Imported", pl.Get_PriceListDesc("i4bPL2"))
        Assert.False(pl.EditPriceList_Import(New PriceList.PriceListType With {.PriceListNo = "i4bPL9"}))
        Assert.True(pl.Exist_PriceList("i4bPL2"))
        Assert.Equal("", pl.Get_PriceListNo("i4bPL9"))

        Assert.True(pl.AddPriceListItem_Import(PriceItem("i4bPL2", "i4bBX", 12, 100)))
        Assert.Equal(0.0, CDbl(Scalar("SELECT UnitVat FROM GroupPriceList WHERE PriceListNo = 'i4bPL2'")))
        Assert.False(pl.AddPriceListItem_Import(PriceItem("i4bPL2", "i4bBX", 12, 100)))
        Assert.True(pl.EditPriceListItem_Import(PriceItem("i4bPL2", "i4bBX", 12, 105)))
        Assert.False(pl.EditPriceListItem_Import(PriceItem("i4bPL2", "i4bPC", 1, 9)))
        Assert.True(pl.Exist_PriceListItem("i4bPL2", "i4bPLI", "i4bBX"))
        Assert.False(pl.Exist_PriceListItem("i4bPL2", "i4bPLI", "i4bPC"))
        Assert.False(pl.Exist_PriceListItem_UnitFactor_1("i4bPL2", "i4bPLI"))
        Assert.True(pl.AddPriceListItem_Import(PriceItem("i4bPL2", "i4bPC", 1, 9)))
        Assert.True(pl.Exist_PriceListItem_UnitFactor_1("i4bPL2", "i4bPLI"))

        ' Approval is one-way.
        Assert.False(pl.IsApproved("i4bPL2"))
        Assert.True(pl.Approved_GroupPriceList("i4bPL2"))
        Assert.False(pl.Approved_GroupPriceList("i4bPL2"))
        Assert.True(pl.IsApproved("i4bPL2"))
        Assert.True(pl.Get_Approved("i4bPL2"))

        ' A list in use by a promotion or a customer.
        Assert.False(pl.Exist_Use_By_Promotion("i4bPL2"))
        Assert.False(pl.Exist_Use_By_Customer("i4bPL2"))
        Exec("INSERT INTO PromStep(PromType, FreeItemCode1) VALUES('PPL', 'i4bPL2')", "INSERT INTO Customer(CustNo, PriceListNo) VALUES('i4bCU1', 'i4bPL2')")
        Assert.True(pl.Exist_Use_By_Promotion("i4bPL2"))
        Assert.True(pl.Exist_Use_By_Customer("i4bPL2"))

        Assert.True(pl.DeleteGroupPriceList("i4bPL2", "i4bPLI"))
        Assert.True(pl.DeleteGroupPrice("i4bPL2"))
        Assert.False(pl.Exist_PriceList("i4bPL2"))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM GroupPriceList WHERE PriceListNo = 'i4bPL2'")))
    End Sub
End Class
