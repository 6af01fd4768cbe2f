''' <summary>L7 Product classes, L8 Categories, L9 Units, L10 Units of item.</summary>
Public Class ItemClassUnitTests
    Public Sub New()
        Connect()
        Exec("DELETE FROM Class WHERE ClassCode LIKE 'i4a%'")
        Exec("DELETE FROM Category WHERE CategoryCode LIKE 'i4a%'")
        Exec("DELETE FROM Unit WHERE UnitCode LIKE 'i4a%'")
        Exec("DELETE FROM UnitOfItem WHERE ItemCode LIKE 'i4a%'")
        Exec("DELETE FROM Item WHERE ItemCode LIKE 'i4a%'")
        Exec("DELETE FROM StockOnVan WHERE VanNo LIKE 'i4a%'")
        Exec("DELETE FROM Sales WHERE SalesNo LIKE 'i4a%'")
        Exec("DELETE FROM ProductGroupDetail WHERE GroupCode LIKE 'i4a%'")
        Exec("DELETE FROM ProductGroup WHERE GroupCode LIKE 'i4a%'")
        Exec("DELETE FROM UserLog WHERE CmdText LIKE '%i4a%'")
        Dialogs.Shown()
    End Sub

    ''' <summary>Items i4aI1 (class C1, category G1, on hand on van i4aV1) and i4aI2 (C2, G2, only damaged
    ''' stock), both in product group i4aPG of salesman i4aS1.</summary>
    Private Sub SeedItemsOnVan()
        Exec("INSERT INTO Item(ItemCode, ClassCode, CategoryCode) VALUES('i4aI1','i4aC1','i4aG1'),('i4aI2','i4aC2','i4aG2')")
        Exec("INSERT INTO StockOnVan(VanNo, ItemCode, OnhandQty, DamageQty) VALUES('i4aV1','i4aI1',5,0),('i4aV1','i4aI2',0,3)")
        Exec("INSERT INTO ProductGroup(GroupCode) VALUES('i4aPG')")
        Exec("INSERT INTO ProductGroupDetail(GroupCode, ItemCode) VALUES('i4aPG','i4aI1'),('i4aPG','i4aI2')")
        Exec("INSERT INTO Sales(SalesNo, GroupCode) VALUES('i4aS1','i4aPG')")
    End Sub

    <Fact>
    Public Sub Class_add_read_edit_delete_and_lookups()
        Dim c As New ProductClass
        Dim rec As New ProductClass.ClassType With {.ClassCode = "i4aC1", .ClassName = "Drinks"}
        Assert.Equal(1S, c.AddClass(rec))
        Assert.Equal(1S, c.IsExist("i4aC1"))
        Assert.Equal("Drinks", c.GetClassName("i4aC1"))
        Assert.Equal("Drinks", Col(c.GetClass("i4aC1"), "ClassName").Single())
        Assert.Contains("i4aC1", Col(c.GetClassAll(), "ClassCode"))
        Assert.Contains("i4aC1", Col(c.Select_ClassLookup(), "ClassCode"))
        Dim rpt As New DataSet
        Assert.True(c.Select_Class_RPT(rpt))
        Assert.Contains("i4aC1", Col(rpt, "ClassCode"))
        Dim combo As List(Of String) = Col(c.Select_Class_Combo(New DataSet, True), "ClassCode")
        Assert.Equal({" #0Select", " #1ALL"}, combo.Take(2))
        Assert.Contains("i4aC1", combo)
        Assert.Equal(" #0Select", Col(c.Select_Class_Combo(New DataSet), "ClassCode")(0))

        rec.ClassName = "Beverages"
        Assert.Equal(1S, c.EditClass(rec))
        Assert.Equal("Beverages", c.GetClassName("i4aC1"))
        Assert.Equal(1S, c.DeleteClass("i4aC1"))
        Assert.Equal(0S, c.IsExist("i4aC1"))
        LoggedAddEditDelete("i4aC1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Class_use_checks_van_lookups_and_import_variants()
        Dim c As New ProductClass
        For Each code As String In {"i4aC1", "i4aC2", "i4aC3"}
            Assert.True(c.AddClass_Import(New ProductClass.ClassType With {.ClassCode = code, .ClassName = "Class " & code}))
        Next
        Assert.False(c.AddClass_Import(New ProductClass.ClassType With {.ClassCode = "i4aC1", .ClassName = "x"}))
        Assert.Contains("Duplicate entry", c.ERR)
        Assert.True(c.EditClass_Import(New ProductClass.ClassType With {.ClassCode = "i4aC3", .ClassName = "Third"}))
        Assert.Equal("Third", c.GetClassName("i4aC3"))
        Assert.False(c.EditClass_Import(New ProductClass.ClassType With {.ClassCode = "i4aC9", .ClassName = "x"}))

        SeedItemsOnVan()
        Exec("INSERT INTO Category(CategoryCode, CategoryName, ClassCode) VALUES('i4aG1','Soda','i4aC1')")
        Assert.Equal(1S, c.IsClass_Exist_In_Cate("i4aC1"))
        Assert.Equal(0S, c.IsClass_Exist_In_Cate("i4aC2"))
        Assert.Equal(1S, c.IsClass_Exist_In_Item("i4aC2"))
        Assert.Equal(0S, c.IsClass_Exist_In_Item("i4aC3"))

        Assert.Equal({"i4aC1"}, Col(c.Select_Class(New DataSet, "i4aV1"), "ClassCode"))
        Assert.Equal({"i4aC1"}, Col(c.Select_Class(New DataSet, "i4aV1", False), "ClassCode"))
        Assert.Equal({"i4aC2"}, Col(c.Select_Class(New DataSet, "i4aV1", True), "ClassCode"))
        Dim ds As New DataSet
        Assert.True(c.Select_Class_By_SalesmanProduct(ds, "i4aS1", "i4aV1", True))
        Assert.Equal({"i4aC2"}, Col(ds, "ClassCode"))
        ds = New DataSet
        Assert.True(c.Select_Class_By_SalesmanProduct(ds, "i4aS2", "i4aV1", False))
        Assert.Empty(ds.Tables(0).Rows)

        Assert.True(c.DeleteClass_Import("i4aC3"))
        Assert.True(c.DeleteClass_Import("i4aC3"))
        Assert.Equal(0S, c.DeleteClass("i4aC3"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Category_add_read_edit_delete_and_lookups()
        Dim g As New Category
        Dim rec As New Category.CategoryType With {.CategoryCode = "i4aG1", .CategoryName = "Soda", .ClassCode = "i4aC1"}
        Assert.Equal(1S, g.AddCategory(rec))
        Assert.Equal(1S, g.IsExist("i4aG1"))
        Assert.Equal("Soda", g.GetCategoryNameByCategory("i4aG1"))
        Assert.Equal("Soda", g.GetCategoryNameByClassByCategory("i4aC1", "i4aG1"))
        Assert.Equal("", g.GetCategoryNameByClassByCategory("i4aC2", "i4aG1"))
        Assert.Equal("i4aC1", g.GetClassCodeByCategory("i4aG1"))
        Assert.Equal("Soda", Col(g.GetCategory("i4aG1"), "CategoryName").Single())
        Assert.Contains("i4aG1", Col(g.GetCategoryAll(), "CategoryCode"))
        Assert.Equal({"i4aG1"}, Col(g.GetCategoryByClass("i4aC1"), "CategoryCode"))
        Assert.Equal({"i4aG1"}, Col(g.Select_Category_Combo(New DataSet, "i4aC1"), "CategoryCode"))
        Assert.Equal({" #0Select", " #1ALL", "i4aG1"}, Col(g.Select_Category_Combo(New DataSet, "i4aC1", True), "CategoryCode"))
        Assert.Contains("i4aG1", Col(g.Select_Category_Combo(New DataSet), "CategoryCode"))
        Dim rpt As New DataSet
        Assert.True(g.Select_Category_RPT(rpt, "i4aC1"))
        Assert.Equal({"i4aG1"}, Col(rpt, "CategoryCode"))
        mDeclaration.Lp_ClassCode = "'i4aC1','i4aC2'"
        Assert.Equal({"i4aG1"}, Col(g.Select_LookUpCategory(), "CategoryCode"))
        mDeclaration.Lp_ClassCode = ""
        Assert.DoesNotContain("i4aG1", Col(g.Select_LookUpCategory(), "CategoryCode"))

        rec.CategoryName = "Soft drinks" : rec.ClassCode = "i4aC2"
        Assert.Equal(1S, g.EditCategory(rec))
        Assert.Equal("i4aC2", g.GetClassCodeByCategory("i4aG1"))
        Assert.Equal(1S, g.DeleteCategory("i4aG1"))
        Assert.Equal(0S, g.IsExist("i4aG1"))
        LoggedAddEditDelete("i4aG1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Category_class_change_in_items_van_lookups_and_import_variants()
        Dim g As New Category
        Dim rec As New Category.CategoryType With {.CategoryCode = "i4aG2", .CategoryName = "Snacks", .ClassCode = "i4aC2"}
        Assert.True(g.AddCategory_Import(rec))
        Assert.True(g.AddCategory_Import(New Category.CategoryType With {.CategoryCode = "i4aG1", .CategoryName = "Soda", .ClassCode = "i4aC1"}))
        Assert.False(g.AddCategory_Import(rec))
        Assert.Contains("Duplicate entry", g.ERR)
        Assert.False(g.EditCategory_Import(New Category.CategoryType With {.CategoryCode = "i4aG9"}))

        SeedItemsOnVan()
        Assert.Equal(1S, g.IsCategory_Exist_In_Item("i4aG2"))
        Assert.Equal({"i4aG1"}, Col(g.Select_Category(New DataSet, "i4aV1", "i4aC1"), "CategoryCode"))
        Assert.Empty(g.Select_Category(New DataSet, "i4aV1", "i4aC2").Tables(0).Rows)
        Assert.Equal({"i4aG2"}, Col(g.Select_Category(New DataSet, "i4aV1", "i4aC2", True), "CategoryCode"))
        Dim ds As New DataSet
        Assert.True(g.Select_Category_By_SalesmanProduct(ds, "i4aS1", "i4aV1", "i4aC1", False))
        Assert.Equal({"i4aG1"}, Col(ds, "CategoryCode"))

        ' Moving a category to another class moves its items with it.
        rec.ClassCode = "i4aC3"
        Assert.True(g.EditCategory_Import(rec))
        Assert.Equal(1S, g.ChangeClass_In_Item("i4aC3", "i4aC2", "i4aG2"))
        Assert.Equal("i4aC3", Scalar("SELECT ClassCode FROM Item WHERE ItemCode = 'i4aI2'"))
        Assert.Equal(0S, g.ChangeClass_In_Item("i4aC3", "i4aC2", "i4aG2"))
        Assert.True(g.DeleteCategory_Import("i4aG2"))
        Assert.Equal(0S, g.IsExist("i4aG2"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Unit_add_read_edit_delete_and_import_variants()
        Dim u As New Unit
        Dim rec As New Unit.UnitType With {.UnitCode = "i4aU1", .UnitName = "Piece"}
        Assert.Equal(1S, u.AddUnit(rec))
        Assert.Equal(1S, u.IsExist("i4aU1"))
        Assert.Equal("Piece", u.GetUnitName("i4aU1"))
        Assert.Equal("Piece", Col(u.GetUnit("i4aU1"), "UnitName").Single())
        Assert.Contains("i4aU1", Col(u.GetUnit(), "UnitCode"))
        rec.UnitName = "Pieces"
        Assert.Equal(1S, u.EditUnit(rec))
        Assert.Equal("Pieces", u.GetUnitName("i4aU1"))
        Assert.Equal(1S, u.DeleteUnit("i4aU1"))
        Assert.Equal(0S, u.IsExist("i4aU1"))
        LoggedAddEditDelete("i4aU1")

        Dim imp As New Unit.UnitType With {.UnitCode = "i4aU2", .UnitName = "Box"}
        Assert.True(u.AddUnit_Import(imp))
        Assert.False(u.AddUnit_Import(imp))
        Assert.Contains("Duplicate entry", u.ERR)
        imp.UnitName = "Boxes"
        Assert.True(u.EditUnit_Import(imp))
        Assert.Equal("Boxes", u.GetUnitName("i4aU2"))
        Assert.False(u.EditUnit_Import(New Unit.UnitType With {.UnitCode = "i4aU9"}))
        Assert.True(u.DeleteUnit_Import("i4aU2"))
        Assert.True(u.DeleteUnit_Import("i4aU2"))
        Assert.Equal(0S, u.DeleteUnit("i4aU2"))
        Assert.Equal(0, Logged("i4aU2", 1, 0, 0))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub UnitOfItem_add_read_edit_delete_factors_and_prices()
        Exec("INSERT INTO Unit(UnitCode, UnitName) VALUES('i4aPCS','Piece'),('i4aBOX','Box'),('i4aCTN','Carton')")
        Dim ui As New UnitOfItem
        Assert.Equal(1S, ui.AddUnit(New UnitOfItem.UnitOfItemType With {.ItemCode = "i4aI1", .UnitCode = "i4aPCS", .UnitFactor = 1, .UnitPrice = 10.5, .UnitCost = 8}))
        Assert.Equal(1S, ui.AddUnit(New UnitOfItem.UnitOfItemType With {.ItemCode = "i4aI1", .UnitCode = "i4aBOX", .UnitFactor = 12, .UnitPrice = 120, .UnitCost = 90}))
        Assert.Equal(1S, ui.AddUnit(New UnitOfItem.UnitOfItemType With {.ItemCode = "i4aI1", .UnitCode = "i4aCTN", .UnitFactor = 24, .UnitPrice = 230, .UnitCost = 180}))

        Assert.Equal({"i4aCTN", "i4aBOX", "i4aPCS"}, Col(ui.GetUnitOfItem("i4aI1"), "UnitCode"))
        Assert.Equal({"i4aCTN", "i4aBOX", "i4aPCS"}, Col(ui.GetUnit("i4aI1 "), "UnitCode"))
        Assert.Equal({"i4aCTN", "i4aBOX", "i4aPCS"}, Col(ui.SelectUnitOfItem(New DataSet, "i4aI1"), "UnitCode"))
        Assert.Equal({"i4aBOX", "i4aCTN", "i4aPCS"}, Col(ui.GetUnitOfItem(), "UnitCode").Where(Function(x) x.StartsWith("i4a")))
        Assert.Equal("Box", Col(ui.GetUnitOfItem("i4aI1", "i4aBOX"), "UnitName").Single())
        Assert.Equal({"i4aBOX", "i4aPCS"}, Col(ui.GetUnitOfItemByUnitFactor("i4aI1", 20), "UnitCode"))
        Assert.Equal(10.5, ui.GetUnitPrice("i4aI1", "i4aPCS"))
        Assert.Equal(12, ui.GetUnitFactor("i4aI1", "i4aBOX"))
        Assert.Equal("i4aBOX", ui.Get_UnitCode("i4aI1", 20))
        Assert.Equal("Carton", ui.Get_UnitName("i4aI1", "i4aCTN"))
        Assert.Equal(24.0F, ui.GetBiggestUnitFactor("i4aI1"))
        Assert.Equal({"i4aCTN"}, Col(ui.GetBiggestUnit("i4aI1"), "UnitCode"))
        Assert.Equal("Piece", ui.GetSmallestUnit_UnitName("i4aI1"))
        Dim got As UnitOfItem.UnitOfItemType = ui.GetUnitOfItemRecord("i4aI1", "i4aBOX")
        Assert.True(got.IsRecord)
        Assert.Equal({"Box", "12", "120", "90"}, {got.UnitName, got.UnitFactor.ToString(), got.UnitPrice.ToString(), got.UnitCost.ToString()})

        Assert.Equal(1S, ui.EditUnit(New UnitOfItem.UnitOfItemType With {.ItemCode = "i4aI1", .UnitCode = "i4aBOX", .UnitFactor = 6, .UnitPrice = 61.25, .UnitCost = 45}))
        Assert.Equal(6.0F, ui.Get_UnitFactor_Import("i4aI1", "i4aBOX"))
        Assert.Equal(61.25F, ui.Get_UnitPrice_Import("i4aI1", "i4aBOX"))
        Assert.Equal(1S, ui.DeleteUnit("i4aI1", "i4aBOX"))
        Assert.False(ui.GetUnitOfItemRecord("i4aI1", "i4aBOX").IsRecord)
        Assert.Equal(2S, ui.DeleteUnit("i4aI1"))
        Assert.Empty(ui.GetUnitOfItem("i4aI1").Tables(0).Rows)
        Assert.Equal(3, Logged("i4aI1", 1, 0, 0))
        Assert.Equal(1, Logged("i4aI1", 0, 0, 1))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub UnitOfItem_import_variants_base_unit_and_existence_checks()
        Exec("INSERT INTO Unit(UnitCode, UnitName) VALUES('i4aPCS','Piece'),('i4aBOX','Box')")
        Dim ui As New UnitOfItem
        Dim box As New UnitOfItem.UnitOfItemType With {.ItemCode = "i4aI2", .UnitCode = "i4aBOX", .UnitFactor = 12, .UnitPrice = 100, .UnitCost = 80, .Barcode = "i4a885001", .UnitStatus = "2"}
        Assert.True(ui.AddUnit_Import(box))
        Assert.False(ui.AddUnit_Import(box))
        Assert.Contains("Duplicate entry", ui.ERR)
        Assert.False(ui.IsExist_UnitFactor_1("i4aI2"))
        Assert.Equal("", ui.Get_UnitCode_Smallest_Import("i4aI2"))
        Assert.True(ui.Insert_UnitOfItem(New UnitOfItem.UnitOfItemType With {.ItemCode = "i4aI2", .UnitCode = "i4aPCS", .UnitFactor = 1, .UnitPrice = 9, .UnitCost = 7, .Barcode = "i4a885002", .UnitStatus = "1"}))
        Assert.True(ui.IsExist_UnitFactor_1("i4aI2"))
        Assert.Equal("i4aPCS", ui.Get_UnitCode_Smallest_Import("i4aI2"))
        Assert.True(ui.Exist_UnitOfItem("i4aI2", "i4aBOX"))
        Assert.False(ui.Exist_UnitOfItem("i4aI2", "i4aCTN"))
        Dim ds As DataSet = ui.Select_UnitOfItem(New DataSet, "i4aI2")
        Assert.Equal({"i4a885001", "i4a885002"}, Col(ds, "Barcode"))
        Assert.Equal({"2", "1"}, Col(ds, "UnitStatus"))

        box.UnitPrice = 110 : box.Barcode = "i4a885003" : box.UnitStatus = "1"
        Assert.True(ui.EditUnit_Import(box))
        Assert.Equal("i4a885003", Scalar("SELECT Barcode FROM UnitOfItem WHERE ItemCode = 'i4aI2' AND UnitCode = 'i4aBOX'"))
        Dim rec As UnitOfItem.UnitOfItemType = ui.Get_UnitOfItem_Import("i4aI2", "i4aBOX")
        Assert.True(rec.IsRecord)
        Assert.Equal(110.0, rec.UnitPrice)
        ' A row that is missing, or whose unit has no Unit row, is not found.
        ui.ERR = ""
        Assert.False(ui.EditUnit_Import(New UnitOfItem.UnitOfItemType With {.ItemCode = "i4aI2", .UnitCode = "i4aCTN"}))
        Assert.Equal("", ui.ERR)
        Exec("INSERT INTO UnitOfItem(ItemCode, UnitCode, UnitFactor) VALUES('i4aI2','i4aXXX',48)")
        Assert.False(ui.Get_UnitOfItem_Import("i4aI2", "i4aXXX").IsRecord)
        Assert.Equal(48.0F, ui.GetBiggestUnitFactor("i4aI2"))
        Assert.Empty(ui.GetBiggestUnit("i4aI2").Rows)

        Assert.True(ui.DeleteUnit_Import("i4aI2", "i4aBOX"))
        Assert.True(ui.DeleteUnit_Import("i4aI2", "i4aBOX"))
        Assert.False(ui.Exist_UnitOfItem("i4aI2", "i4aBOX"))
        Assert.Equal(1, Logged("i4a885002", 1, 0, 0))
        Assert.Equal(0, Logged("i4a885001", 1, 0, 0))
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
