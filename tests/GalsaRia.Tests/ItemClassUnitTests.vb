''' <summary>Product classes, categories, units and units of item.</summary>
Public Class ItemClassUnitTests
    Public Sub New()
        Connect()
        ' Every code these tests use starts with mst, so these deletes clear what earlier runs
        ' left without touching other data. UserLog rows are matched on their statement text,
        ' which is also how Logged counts them.
        Exec("DELETE FROM Class WHERE ClassCode LIKE 'mst%'")
        Exec("DELETE FROM Category WHERE CategoryCode LIKE 'mst%'")
        Exec("DELETE FROM Unit WHERE UnitCode LIKE 'mst%'")
        Exec("DELETE FROM UnitOfItem WHERE ItemCode LIKE 'mst%'")
        Exec("DELETE FROM Item WHERE ItemCode LIKE 'mst%'")
        Exec("DELETE FROM StockOnVan WHERE VanNo LIKE 'mst%'")
        Exec("DELETE FROM Sales WHERE SalesNo LIKE 'mst%'")
        Exec("DELETE FROM ProductGroupDetail WHERE GroupCode LIKE 'mst%'")
        Exec("DELETE FROM ProductGroup WHERE GroupCode LIKE 'mst%'")
        Exec("DELETE FROM UserLog WHERE CmdText LIKE '%mst%'")
        ' Called for its side effect: it drops captions collected before this instance, so each
        ' test's final Assert.Empty sees only its own boxes.
        Dialogs.Shown()
    End Sub

    ''' <summary>Items mstI1 (class C1, category G1, on hand on van mstV1) and mstI2 (C2, G2, only damaged
    ''' stock), both in product group mstPG of salesman mstS1.</summary>
    Private Sub SeedItemsOnVan()
        ' Items refer to classes and categories by code only, and no Class or Category rows are
        ' made here, so the tests add the ones they need.
        Exec("INSERT INTO Item(ItemCode, ClassCode, CategoryCode) VALUES('mstI1','mstC1','mstG1'),('mstI2','mstC2','mstG2')")
        ' mstI1 has 5 on hand and no damage, while mstI2 has none on hand and 3 damaged. The van
        ' lookups split on this: the default lists mstI1's class or category, and the True flag
        ' lists mstI2's.
        Exec("INSERT INTO StockOnVan(VanNo, ItemCode, OnhandQty, DamageQty) VALUES('mstV1','mstI1',5,0),('mstV1','mstI2',0,3)")
        Exec("INSERT INTO ProductGroup(GroupCode) VALUES('mstPG')")
        Exec("INSERT INTO ProductGroupDetail(GroupCode, ItemCode) VALUES('mstPG','mstI1'),('mstPG','mstI2')")
        ' The salesman reaches both items only through product group mstPG.
        Exec("INSERT INTO Sales(SalesNo, GroupCode) VALUES('mstS1','mstPG')")
    End Sub

    <Fact>
    Public Sub Class_add_read_edit_delete_and_lookups()
        Dim c As New ProductClass
        Dim rec As New ProductClass.ClassType With {.ClassCode = "mstC1", .ClassName = "Drinks"}
        ' AddClass returns a Short, 1 on success, as do IsExist, EditClass and DeleteClass; 0
        ' means no row.
        Assert.Equal(1S, c.AddClass(rec))
        Assert.Equal(1S, c.IsExist("mstC1"))
        Assert.Equal("Drinks", c.GetClassName("mstC1"))
        Assert.Equal("Drinks", Col(c.GetClass("mstC1"), "ClassName").Single())
        Assert.Contains("mstC1", Col(c.GetClassAll(), "ClassCode"))
        Assert.Contains("mstC1", Col(c.Select_ClassLookup(), "ClassCode"))
        Dim rpt As New DataSet
        Assert.True(c.Select_Class_RPT(rpt))
        Assert.Contains("mstC1", Col(rpt, "ClassCode"))
        ' With True the combo gets two leading placeholder rows, " #0Select" then " #1ALL", ahead
        ' of the real codes; without it only " #0Select" leads.
        Dim combo As List(Of String) = Col(c.Select_Class_Combo(New DataSet, True), "ClassCode")
        Assert.Equal({" #0Select", " #1ALL"}, combo.Take(2))
        Assert.Contains("mstC1", combo)
        Assert.Equal(" #0Select", Col(c.Select_Class_Combo(New DataSet), "ClassCode")(0))

        rec.ClassName = "Beverages"
        Assert.Equal(1S, c.EditClass(rec))
        Assert.Equal("Beverages", c.GetClassName("mstC1"))
        Assert.Equal(1S, c.DeleteClass("mstC1"))
        Assert.Equal(0S, c.IsExist("mstC1"))
        ' The add, the edit and the delete each wrote exactly one UserLog row with the matching
        ' flag.
        LoggedAddEditDelete("mstC1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Class_use_checks_van_lookups_and_import_variants()
        Dim c As New ProductClass
        For Each code As String In {"mstC1", "mstC2", "mstC3"}
            ' The import variants return Boolean and report failure through ERR instead of a
            ' message box, so Dialogs stays empty at the end.
            Assert.True(c.AddClass_Import(New ProductClass.ClassType With {.ClassCode = code, .ClassName = "Class " & code}))
        Next
        Assert.False(c.AddClass_Import(New ProductClass.ClassType With {.ClassCode = "mstC1", .ClassName = "x"}))
        Assert.Contains("Duplicate entry", c.ERR)
        Assert.True(c.EditClass_Import(New ProductClass.ClassType With {.ClassCode = "mstC3", .ClassName = "Third"}))
        Assert.Equal("Third", c.GetClassName("mstC3"))
        ' A code with no row cannot be edited, so the import edit returns False.
        Assert.False(c.EditClass_Import(New ProductClass.ClassType With {.ClassCode = "mstC9", .ClassName = "x"}))

        SeedItemsOnVan()
        Exec("INSERT INTO Category(CategoryCode, CategoryName, ClassCode) VALUES('mstG1','Soda','mstC1')")
        ' Only mstC1 has a category; mstC2 is used by item mstI2, and mstC3 is used by nothing,
        ' which is what the two in-use checks report.
        Assert.Equal(1S, c.IsClass_Exist_In_Cate("mstC1"))
        Assert.Equal(0S, c.IsClass_Exist_In_Cate("mstC2"))
        Assert.Equal(1S, c.IsClass_Exist_In_Item("mstC2"))
        Assert.Equal(0S, c.IsClass_Exist_In_Item("mstC3"))

        ' On van mstV1, class mstC1 has stock on hand and mstC2 has only damaged stock. False
        ' gives the same list as the default, and True gives the damaged side.
        Assert.Equal({"mstC1"}, Col(c.Select_Class(New DataSet, "mstV1"), "ClassCode"))
        Assert.Equal({"mstC1"}, Col(c.Select_Class(New DataSet, "mstV1", False), "ClassCode"))
        Assert.Equal({"mstC2"}, Col(c.Select_Class(New DataSet, "mstV1", True), "ClassCode"))
        Dim ds As New DataSet
        ' Going through salesman mstS1's product group, the damaged-stock flag again yields only
        ' mstC2.
        Assert.True(c.Select_Class_By_SalesmanProduct(ds, "mstS1", "mstV1", True))
        Assert.Equal({"mstC2"}, Col(ds, "ClassCode"))
        ds = New DataSet
        ' mstS2 has no row, so the call still returns True but the table is empty.
        Assert.True(c.Select_Class_By_SalesmanProduct(ds, "mstS2", "mstV1", False))
        Assert.Empty(ds.Tables(0).Rows)

        Assert.True(c.DeleteClass_Import("mstC3"))
        ' The import delete returns True even when the code is already gone, while DeleteClass
        ' then reports 0 rows.
        Assert.True(c.DeleteClass_Import("mstC3"))
        Assert.Equal(0S, c.DeleteClass("mstC3"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Category_add_read_edit_delete_and_lookups()
        Dim g As New Category
        Dim rec As New Category.CategoryType With {.CategoryCode = "mstG1", .CategoryName = "Soda", .ClassCode = "mstC1"}
        Assert.Equal(1S, g.AddCategory(rec))
        Assert.Equal(1S, g.IsExist("mstG1"))
        Assert.Equal("Soda", g.GetCategoryNameByCategory("mstG1"))
        ' The lookup by class and category returns an empty string when the category sits under
        ' another class.
        Assert.Equal("Soda", g.GetCategoryNameByClassByCategory("mstC1", "mstG1"))
        Assert.Equal("", g.GetCategoryNameByClassByCategory("mstC2", "mstG1"))
        Assert.Equal("mstC1", g.GetClassCodeByCategory("mstG1"))
        Assert.Equal("Soda", Col(g.GetCategory("mstG1"), "CategoryName").Single())
        Assert.Contains("mstG1", Col(g.GetCategoryAll(), "CategoryCode"))
        Assert.Equal({"mstG1"}, Col(g.GetCategoryByClass("mstC1"), "CategoryCode"))
        Assert.Equal({"mstG1"}, Col(g.Select_Category_Combo(New DataSet, "mstC1"), "CategoryCode"))
        ' With True the two placeholders lead; without it only the codes of that class come back.
        Assert.Equal({" #0Select", " #1ALL", "mstG1"}, Col(g.Select_Category_Combo(New DataSet, "mstC1", True), "CategoryCode"))
        Assert.Contains("mstG1", Col(g.Select_Category_Combo(New DataSet), "CategoryCode"))
        Dim rpt As New DataSet
        Assert.True(g.Select_Category_RPT(rpt, "mstC1"))
        Assert.Equal({"mstG1"}, Col(rpt, "CategoryCode"))
        ' Lp_ClassCode is shared state, a quoted list of class codes that the category lookup
        ' filters on. It is set back to empty right after, and with the empty list mstG1 is not
        ' returned.
        mDeclaration.Lp_ClassCode = "'mstC1','mstC2'"
        Assert.Equal({"mstG1"}, Col(g.Select_LookUpCategory(), "CategoryCode"))
        mDeclaration.Lp_ClassCode = ""
        Assert.DoesNotContain("mstG1", Col(g.Select_LookUpCategory(), "CategoryCode"))

        rec.CategoryName = "Soft drinks" : rec.ClassCode = "mstC2"
        ' The edit also moves the category to mstC2, which GetClassCodeByCategory then reports.
        Assert.Equal(1S, g.EditCategory(rec))
        Assert.Equal("mstC2", g.GetClassCodeByCategory("mstG1"))
        Assert.Equal(1S, g.DeleteCategory("mstG1"))
        Assert.Equal(0S, g.IsExist("mstG1"))
        LoggedAddEditDelete("mstG1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Category_class_change_in_items_van_lookups_and_import_variants()
        Dim g As New Category
        Dim rec As New Category.CategoryType With {.CategoryCode = "mstG2", .CategoryName = "Snacks", .ClassCode = "mstC2"}
        Assert.True(g.AddCategory_Import(rec))
        Assert.True(g.AddCategory_Import(New Category.CategoryType With {.CategoryCode = "mstG1", .CategoryName = "Soda", .ClassCode = "mstC1"}))
        ' Adding the same record a second time fails on the duplicate key.
        Assert.False(g.AddCategory_Import(rec))
        Assert.Contains("Duplicate entry", g.ERR)
        ' Only CategoryCode is set, and no row has that code, so the edit returns False.
        Assert.False(g.EditCategory_Import(New Category.CategoryType With {.CategoryCode = "mstG9"}))

        SeedItemsOnVan()
        Assert.Equal(1S, g.IsCategory_Exist_In_Item("mstG2"))
        ' Category lookups on the van follow the same stock split: mstC1 with stock on hand gives
        ' mstG1, and mstC2 gives nothing unless the damaged flag is True.
        Assert.Equal({"mstG1"}, Col(g.Select_Category(New DataSet, "mstV1", "mstC1"), "CategoryCode"))
        Assert.Empty(g.Select_Category(New DataSet, "mstV1", "mstC2").Tables(0).Rows)
        Assert.Equal({"mstG2"}, Col(g.Select_Category(New DataSet, "mstV1", "mstC2", True), "CategoryCode"))
        Dim ds As New DataSet
        Assert.True(g.Select_Category_By_SalesmanProduct(ds, "mstS1", "mstV1", "mstC1", False))
        Assert.Equal({"mstG1"}, Col(ds, "CategoryCode"))

        ' Moving a category to another class moves its items with it.
        rec.ClassCode = "mstC3"
        Assert.True(g.EditCategory_Import(rec))
        ' The arguments are the new class, the old class and the category. The first run moves
        ' mstI2 from mstC2 to mstC3 and returns 1, and the second finds no item left in mstC2 and
        ' returns 0.
        Assert.Equal(1S, g.ChangeClass_In_Item("mstC3", "mstC2", "mstG2"))
        Assert.Equal("mstC3", Scalar("SELECT ClassCode FROM Item WHERE ItemCode = 'mstI2'"))
        Assert.Equal(0S, g.ChangeClass_In_Item("mstC3", "mstC2", "mstG2"))
        Assert.True(g.DeleteCategory_Import("mstG2"))
        Assert.Equal(0S, g.IsExist("mstG2"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Unit_add_read_edit_delete_and_import_variants()
        Dim u As New Unit
        Dim rec As New Unit.UnitType With {.UnitCode = "mstU1", .UnitName = "Piece"}
        Assert.Equal(1S, u.AddUnit(rec))
        Assert.Equal(1S, u.IsExist("mstU1"))
        Assert.Equal("Piece", u.GetUnitName("mstU1"))
        Assert.Equal("Piece", Col(u.GetUnit("mstU1"), "UnitName").Single())
        Assert.Contains("mstU1", Col(u.GetUnit(), "UnitCode"))
        rec.UnitName = "Pieces"
        Assert.Equal(1S, u.EditUnit(rec))
        Assert.Equal("Pieces", u.GetUnitName("mstU1"))
        Assert.Equal(1S, u.DeleteUnit("mstU1"))
        Assert.Equal(0S, u.IsExist("mstU1"))
        ' The Short-returning add, edit and delete were each logged once.
        LoggedAddEditDelete("mstU1")

        Dim imp As New Unit.UnitType With {.UnitCode = "mstU2", .UnitName = "Box"}
        Assert.True(u.AddUnit_Import(imp))
        ' The second import add of the same record fails on the duplicate key.
        Assert.False(u.AddUnit_Import(imp))
        Assert.Contains("Duplicate entry", u.ERR)
        imp.UnitName = "Boxes"
        Assert.True(u.EditUnit_Import(imp))
        Assert.Equal("Boxes", u.GetUnitName("mstU2"))
        Assert.False(u.EditUnit_Import(New Unit.UnitType With {.UnitCode = "mstU9"}))
        Assert.True(u.DeleteUnit_Import("mstU2"))
        ' The import delete returns True again after the row is gone, while DeleteUnit then
        ' reports 0.
        Assert.True(u.DeleteUnit_Import("mstU2"))
        Assert.Equal(0S, u.DeleteUnit("mstU2"))
        ' The import variants leave no add row in UserLog for mstU2.
        Assert.Equal(0, Logged("mstU2", 1, 0, 0))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub UnitOfItem_add_read_edit_delete_factors_and_prices()
        ' Unit rows supply the names for the codes. The UnitOfItem rows are added below for an
        ' item that has no Item row.
        Exec("INSERT INTO Unit(UnitCode, UnitName) VALUES('mstPCS','Piece'),('mstBOX','Box'),('mstCTN','Carton')")
        Dim ui As New UnitOfItem
        Assert.Equal(1S, ui.AddUnit(New UnitOfItem.UnitOfItemType With {.ItemCode = "mstI1", .UnitCode = "mstPCS", .UnitFactor = 1, .UnitPrice = 10.5, .UnitCost = 8}))
        Assert.Equal(1S, ui.AddUnit(New UnitOfItem.UnitOfItemType With {.ItemCode = "mstI1", .UnitCode = "mstBOX", .UnitFactor = 12, .UnitPrice = 120, .UnitCost = 90}))
        Assert.Equal(1S, ui.AddUnit(New UnitOfItem.UnitOfItemType With {.ItemCode = "mstI1", .UnitCode = "mstCTN", .UnitFactor = 24, .UnitPrice = 230, .UnitCost = 180}))

        ' Per-item lists come back from largest factor to smallest: carton 24, box 12, piece 1.
        ' GetUnit is given a trailing space and still finds the item.
        Assert.Equal({"mstCTN", "mstBOX", "mstPCS"}, Col(ui.GetUnitOfItem("mstI1"), "UnitCode"))
        Assert.Equal({"mstCTN", "mstBOX", "mstPCS"}, Col(ui.GetUnit("mstI1 "), "UnitCode"))
        Assert.Equal({"mstCTN", "mstBOX", "mstPCS"}, Col(ui.SelectUnitOfItem(New DataSet, "mstI1"), "UnitCode"))
        ' Without an item, every item's units are listed; the mst ones come back as BOX, CTN, PCS,
        ' not by factor.
        Assert.Equal({"mstBOX", "mstCTN", "mstPCS"}, Col(ui.GetUnitOfItem(), "UnitCode").Where(Function(x) x.StartsWith("mst")))
        Assert.Equal("Box", Col(ui.GetUnitOfItem("mstI1", "mstBOX"), "UnitName").Single())
        ' A limit of 20 drops the carton (24) and keeps box (12) and piece (1), largest first;
        ' Get_UnitCode with 20 likewise picks the box.
        Assert.Equal({"mstBOX", "mstPCS"}, Col(ui.GetUnitOfItemByUnitFactor("mstI1", 20), "UnitCode"))
        Assert.Equal(10.5, ui.GetUnitPrice("mstI1", "mstPCS"))
        Assert.Equal(12, ui.GetUnitFactor("mstI1", "mstBOX"))
        Assert.Equal("mstBOX", ui.Get_UnitCode("mstI1", 20))
        Assert.Equal("Carton", ui.Get_UnitName("mstI1", "mstCTN"))
        ' Returned as Single. 24 comes from the carton, GetBiggestUnit returns that carton row,
        ' and the smallest-unit name is that of the factor-1 piece.
        Assert.Equal(24.0F, ui.GetBiggestUnitFactor("mstI1"))
        Assert.Equal({"mstCTN"}, Col(ui.GetBiggestUnit("mstI1"), "UnitCode"))
        Assert.Equal("Piece", ui.GetSmallestUnit_UnitName("mstI1"))
        Dim got As UnitOfItem.UnitOfItemType = ui.GetUnitOfItemRecord("mstI1", "mstBOX")
        Assert.True(got.IsRecord)
        ' Factor, price and cost are compared through ToString, so whole values must print with no
        ' decimals: 12, 120 and 90.
        Assert.Equal({"Box", "12", "120", "90"}, {got.UnitName, got.UnitFactor.ToString(), got.UnitPrice.ToString(), got.UnitCost.ToString()})

        ' The edit changes the box's factor, price and cost; the import getters then read factor 6
        ' and price 61.25 as Single.
        Assert.Equal(1S, ui.EditUnit(New UnitOfItem.UnitOfItemType With {.ItemCode = "mstI1", .UnitCode = "mstBOX", .UnitFactor = 6, .UnitPrice = 61.25, .UnitCost = 45}))
        Assert.Equal(6.0F, ui.Get_UnitFactor_Import("mstI1", "mstBOX"))
        Assert.Equal(61.25F, ui.Get_UnitPrice_Import("mstI1", "mstBOX"))
        Assert.Equal(1S, ui.DeleteUnit("mstI1", "mstBOX"))
        Assert.False(ui.GetUnitOfItemRecord("mstI1", "mstBOX").IsRecord)
        ' Deleting by item alone removes the two remaining rows, piece and carton, and returns 2.
        Assert.Equal(2S, ui.DeleteUnit("mstI1"))
        Assert.Empty(ui.GetUnitOfItem("mstI1").Tables(0).Rows)
        Assert.Equal(3, Logged("mstI1", 1, 0, 0))
        Assert.Equal(1, Logged("mstI1", 0, 0, 1))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub UnitOfItem_import_variants_base_unit_and_existence_checks()
        Exec("INSERT INTO Unit(UnitCode, UnitName) VALUES('mstPCS','Piece'),('mstBOX','Box')")
        Dim ui As New UnitOfItem
        ' Barcodes also start with mst so that the UserLog cleanup and Logged can find statements
        ' by them; UnitStatus is a string code.
        Dim box As New UnitOfItem.UnitOfItemType With {.ItemCode = "mstI2", .UnitCode = "mstBOX", .UnitFactor = 12, .UnitPrice = 100, .UnitCost = 80, .Barcode = "mst885001", .UnitStatus = "2"}
        Assert.True(ui.AddUnit_Import(box))
        Assert.False(ui.AddUnit_Import(box))
        Assert.Contains("Duplicate entry", ui.ERR)
        ' There is no factor-1 unit yet, so the base-unit check is False and the smallest-unit
        ' getter returns an empty string.
        Assert.False(ui.IsExist_UnitFactor_1("mstI2"))
        Assert.Equal("", ui.Get_UnitCode_Smallest_Import("mstI2"))
        ' Insert_UnitOfItem adds the piece with factor 1, and after that both checks find it.
        Assert.True(ui.Insert_UnitOfItem(New UnitOfItem.UnitOfItemType With {.ItemCode = "mstI2", .UnitCode = "mstPCS", .UnitFactor = 1, .UnitPrice = 9, .UnitCost = 7, .Barcode = "mst885002", .UnitStatus = "1"}))
        Assert.True(ui.IsExist_UnitFactor_1("mstI2"))
        Assert.Equal("mstPCS", ui.Get_UnitCode_Smallest_Import("mstI2"))
        Assert.True(ui.Exist_UnitOfItem("mstI2", "mstBOX"))
        Assert.False(ui.Exist_UnitOfItem("mstI2", "mstCTN"))
        Dim ds As DataSet = ui.Select_UnitOfItem(New DataSet, "mstI2")
        ' Rows come back box then piece, the same largest-factor-first order as the other per-item
        ' lists.
        Assert.Equal({"mst885001", "mst885002"}, Col(ds, "Barcode"))
        Assert.Equal({"2", "1"}, Col(ds, "UnitStatus"))

        box.UnitPrice = 110 : box.Barcode = "mst885003" : box.UnitStatus = "1"
        Assert.True(ui.EditUnit_Import(box))
        Assert.Equal("mst885003", Scalar("SELECT Barcode FROM UnitOfItem WHERE ItemCode = 'mstI2' AND UnitCode = 'mstBOX'"))
        Dim rec As UnitOfItem.UnitOfItemType = ui.Get_UnitOfItem_Import("mstI2", "mstBOX")
        Assert.True(rec.IsRecord)
        Assert.Equal(110.0, rec.UnitPrice)
        ' A row that is missing, or whose unit has no Unit row, is not found.
        ui.ERR = ""
        Assert.False(ui.EditUnit_Import(New UnitOfItem.UnitOfItemType With {.ItemCode = "mstI2", .UnitCode = "mstCTN"}))
        Assert.Equal("", ui.ERR)
        ' This row's unit code has no Unit row. The import getter does not find it, yet
        ' GetBiggestUnitFactor still reads 48 from it, while GetBiggestUnit returns no rows.
        Exec("INSERT INTO UnitOfItem(ItemCode, UnitCode, UnitFactor) VALUES('mstI2','mstXXX',48)")
        Assert.False(ui.Get_UnitOfItem_Import("mstI2", "mstXXX").IsRecord)
        Assert.Equal(48.0F, ui.GetBiggestUnitFactor("mstI2"))
        Assert.Empty(ui.GetBiggestUnit("mstI2").Rows)

        Assert.True(ui.DeleteUnit_Import("mstI2", "mstBOX"))
        ' Deleting the same pair twice returns True both times.
        Assert.True(ui.DeleteUnit_Import("mstI2", "mstBOX"))
        Assert.False(ui.Exist_UnitOfItem("mstI2", "mstBOX"))
        ' Counted by barcode: Insert_UnitOfItem left an add row in the log, but AddUnit_Import
        ' left none.
        Assert.Equal(1, Logged("mst885002", 1, 0, 0))
        Assert.Equal(0, Logged("mst885001", 1, 0, 0))
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
