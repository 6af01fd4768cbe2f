''' <summary>
''' L24 Van stock: lines added, adjusted and read as a caller does, the relative moves and the
''' lines they create, warehouse views and the van import. Codes start with I6A-V.
''' </summary>
Public Class StockOnVanTests
    Public Sub New()
        Connect()
        Dialogs.Shown()
    End Sub

    Private Shared Sub CleanVan(ByVal ParamArray vans() As String)
        For Each v As String In vans.Select(Function(x) x.Replace("'", "''"))
            Exec("DELETE FROM StockOnVan WHERE VanNo = '" & v & "'")
            Exec("DELETE FROM Van WHERE VanNo = '" & v & "'")
        Next
    End Sub

    Private Shared Sub AddItem(ByVal code As String, Optional ByVal isCase As Integer = 0)
        Exec("DELETE FROM Item WHERE ItemCode = '" & code & "'")
        Exec("INSERT INTO Item(ItemCode, ItemDesc, IsCase) VALUES('" & code & "', 'Desc " & code & "', " & isCase & ")")
    End Sub

    Private Shared Function Line(ByVal van As String, ByVal item As String, ByVal qty As Integer) As StockOnVan.StockOnVanType
        Return New StockOnVan.StockOnVanType With {.VanNo = van, .ItemCode = item, .PackSize = 12, .OnhandQty = qty, .OnhandAmt = qty * 2.5, .NetCost = 2.5, .MaxStock = 100}
    End Function

    Private Shared Function Qty(ByVal van As String, ByVal item As String, Optional ByVal col As String = "OnhandQty") As Object
        Return Scalar("SELECT " & col & " FROM StockOnVan WHERE VanNo = '" & van & "' AND ItemCode = '" & item & "'")
    End Function

    <Fact>
    Public Sub Stock_line_is_added_adjusted_read_and_deleted()
        CleanVan("I6A-V1")
        AddItem("I6A-VIT1")
        Exec("DELETE FROM UserLog WHERE CmdText LIKE '%''I6A-V1''%'")
        Dim s As New StockOnVan
        Assert.Equal(1S, s.AddStockOnVan(Line("I6A-V1", "I6A-VIT1", 10)))
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM UserLog WHERE Created = 1 AND CmdText LIKE '%INSERT INTO StockOnVan%''I6A-V1''%'")))
        Assert.Equal(1S, s.UpdateOnhandQty("I6A-V1", "I6A-VIT1", 3, False))
        Assert.Equal(7, s.GetOnhandQty("I6A-V1", "I6A-VIT1"))
        Assert.Equal(1S, s.UpdateOnhandQty("I6A-V1", "I6A-VIT1", 5, True))
        Assert.Equal(12, s.GetOnhandQty("I6A-V1", "I6A-VIT1"))
        Dim adjusted As StockOnVan.StockOnVanType = Line("I6A-V1", "I6A-VIT1", 4)
        Assert.Equal(1S, s.AdjustStockOnVan(adjusted))
        Assert.Equal(4, s.GetOnhandQty("I6A-V1", "I6A-VIT1"))
        Assert.Equal(25.0, s.GetOnhandAmt("I6A-V1", "I6A-VIT1"))

        Dim edited As StockOnVan.StockOnVanType = Line("I6A-V1", "I6A-VIT1", 6)
        edited.PackSize = 24
        edited.DamageQty = 2
        Assert.Equal(1S, s.EditStockOnVan(edited))
        Dim row As DataRow = s.GetStockOnVan("I6A-V1").Tables("StockOnVan").Rows(0)
        Assert.Equal("Desc I6A-VIT1", row("ItemDesc"))
        Assert.Equal(6, CInt(row("OnhandQty")))
        Assert.Equal(12, CInt(row("PackSize")))
        Assert.Equal(2, s.Get_DamageQty("I6A-V1", "I6A-VIT1"))
        Assert.Equal(1, s.GetStockOnVan("I6A-V1", "I6A-VIT1").Tables("StockOnVan").Rows.Count)

        Assert.Equal(1S, s.DeleteStockOnVan("I6A-V1", "I6A-VIT1"))
        Assert.Equal(0, s.GetStockOnVan("I6A-V1", "I6A-VIT1").Tables("StockOnVan").Rows.Count)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Relative_moves_create_missing_lines_only_when_allowed()
        CleanVan("I6A-V2")
        Dim s As New StockOnVan
        Assert.False(s.Update_OnhandQty1("I6A-V2", "I6A-VIT2", 5, True))
        Assert.False(s.Update_OnhandQty("I6A-V2", "I6A-VIT2", 5, False, False))
        Assert.Null(Qty("I6A-V2", "I6A-VIT2"))
        ' A missing line starts from the signed change.
        Assert.True(s.Update_OnhandQty("I6A-V2", "I6A-VIT2", 5, False, True))
        Assert.Equal(-5, CInt(Qty("I6A-V2", "I6A-VIT2")))
        Assert.True(s.Update_OnhandQty("I6A-V2", "I6A-VIT2", 8, True, True))
        Assert.True(s.Update_OnhandQty1("I6A-V2", "I6A-VIT2", 1, False))
        Assert.Equal(2, CInt(Qty("I6A-V2", "I6A-VIT2")))
        Assert.True(s.Update_DamageQty("I6A-V2", "I6A-VIT3", 4, True, True))
        Assert.True(s.Update_DamageQty("I6A-V2", "I6A-VIT3", 1, False, False))
        Assert.Equal("0|3", Qty("I6A-V2", "I6A-VIT3", "CONCAT(OnhandQty, '|', DamageQty)"))

        ' Get_StockOnVan reads an existing line and gives defaults for a missing one; Save_StockOnVan
        ' updates or inserts accordingly.
        Dim found As StockOnVan.StockOnVanType = s.Get_StockOnVan("I6A-V2", "I6A-VIT2")
        Assert.True(found.IsRecord)
        Assert.Equal(1S, found.PackSize)
        found.OnhandQty += 10
        Assert.True(s.Save_StockOnVan(found))
        Dim missing As StockOnVan.StockOnVanType = s.Get_StockOnVan("I6A-V2", "I6A-VIT4")
        Assert.False(missing.IsRecord)
        Assert.Equal(1S, missing.PackSize)
        missing.OnhandQty = 9
        Assert.True(s.Save_StockOnVan(missing))
        Assert.True(s.Exist_StockOnVan("I6A-V2", "I6A-VIT4"))
        Assert.Equal("I6A-VIT2|12,I6A-VIT3|0,I6A-VIT4|9",
                     String.Join(",", s.GetStockOnVanByVanRange("I6A-V2", "I6A-V2").Tables("StockOnVan").Rows.Cast(Of DataRow).Select(Function(r) r("ItemCode") & "|" & r("OnhandQty"))))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Warehouse_views_sum_the_warehouse_and_its_vans()
        CleanVan("I6A-VWH", "I6A-V3", "I6A-V4")
        Exec("INSERT INTO Van(VanNo, BranchCode, IsWarehouse, WHCode) VALUES('I6A-VWH', 'I6A-VB', 1, 'I6A-VWH'), ('I6A-V3', 'I6A-VB', 0, 'I6A-VWH'), ('I6A-V4', 'I6A-VB', 0, 'I6A-VWH')")
        AddItem("I6A-VIT5")
        AddItem("I6A-VIT6")
        Dim s As New StockOnVan
        Assert.Equal(1S, s.AddStockOnVan(Line("I6A-VWH", "I6A-VIT5", 10)))
        Assert.Equal(1S, s.AddStockOnVan(Line("I6A-V3", "I6A-VIT5", 3)))
        Assert.Equal(1S, s.AddStockOnVan(Line("I6A-V4", "I6A-VIT5", 4)))
        Assert.Equal(1S, s.AddStockOnVan(Line("I6A-V4", "I6A-VIT6", 0)))

        Dim all As DataTable = s.Select_StockOnWarehouse_View(New DataSet, "I6A-VWH").Tables("StockOnVan")
        Assert.Equal("I6A-VIT5|10|7", String.Join(",", all.Rows.Cast(Of DataRow).Select(Function(r) r("ItemCode") & "|" & r("WHOnhandQty") & "|" & r("VanOnhandQty"))))
        Dim one As DataRow = s.Select_StockOnWarehouse_View(New DataSet, "I6A-VWH", "I6A-V4").Tables("StockOnVan").Rows(0)
        Assert.Equal(4, CInt(one("VanOnhandQty")))
        Assert.Equal("I6A-VWH", s.Get_Warehouse_VanNo("I6A-VB"))
        ' Zero lines are left out of the van view.
        Assert.Equal(0, s.Select_StockOnVan_View(New DataSet, "I6A-V4").Tables("StockOnVan").Select("ItemCode = 'I6A-VIT6'").Length)
        Assert.Equal(2, s.Select_StockOnVan(New DataSet, " I6A-V4 ").Tables("StockOnVan").Rows.Count)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Van_import_and_van_list_reads()
        CleanVan("I6A-V5", "I6A-V'6", "I6A-V7")
        AddItem("I6A-VIT7", 1)
        Dim s As New StockOnVan
        Dim van As New StockOnVan.VanType With {.VanNo = "I6A-V5", .VanDesc = "Van five", .CompanyID = "C1", .BranchCode = "B1", .PrefixCode = "P", .WHCode = "", .CarLicense = "", .Volume = 1.5}
        Assert.False(s.Exist_Van_IR("I6A-V5"))
        Assert.False(s.UpdateVan_Import(van))
        Assert.True(s.AddVan_Import(van))
        van.VanDesc = "Van 5"
        Assert.True(s.UpdateVan_Import(van))
        Assert.True(s.Exist_Van_IR("I6A-V5"))
        Assert.Equal("Van 5", Scalar("SELECT VanDesc FROM Van WHERE VanNo = 'I6A-V5'"))

        Assert.Equal(1S, s.AddStockOnVan_Import(Line("I6A-V5", "I6A-VIT7", 1)))
        Assert.True(s.Insert_StockOnVan(Line("I6A-V'6", "I6A-VIT7", 2)))
        Assert.True(s.Save_StockOnVan_Import(Line("I6A-V7", "I6A-VIT7", 3)))
        Assert.Equal(1S, s.UpdateOnhandQty_Import("I6A-V7", "I6A-VIT7", 2, True))
        Dim upd As StockOnVan.StockOnVanType = Line("I6A-V5", "I6A-VIT7", 8)
        Assert.True(s.Update_StockOnVan(upd))
        ' The list takes plain, quoted and doubled-quote van numbers and skips empty items.
        Dim listed As DataTable = s.GetStockOnVanByVanRange_New("I6A-V5, 'I6A-V''6',,I6A-V7 ").Tables("StockOnVan")
        Assert.Equal("I6A-V'6|2,I6A-V5|8,I6A-V7|5", String.Join(",", listed.Rows.Cast(Of DataRow).Select(Function(r) r("VanNo") & "|" & r("OnhandQty"))))
        Assert.Equal(3, s.GetStockOnVanIsCase().Select("ItemCode = 'I6A-VIT7'").Length)
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
