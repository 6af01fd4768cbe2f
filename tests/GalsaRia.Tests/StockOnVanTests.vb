''' <summary>
''' Van stock: lines added, adjusted and read as a caller does, the relative moves and the
''' lines they create, warehouse views and the van import. Codes start with PMT-V.
''' </summary>
Public Class StockOnVanTests
    ''' <summary>
    ''' Calling Dialogs.Shown here matters for the Assert.Empty(Dialogs.Shown()) at the end of each
    ''' test, which is meant to cover only the dialogs that test raised.
    ''' </summary>
    Public Sub New()
        Connect()
        Dialogs.Shown()
    End Sub

    ''' <summary>
    ''' Quotes are doubled before the text goes into SQL, so a van number such as PMT-V'6 works.
    ''' Both the stock lines and the Van row are removed, so each test starts with nothing left for
    ''' its vans.
    ''' </summary>
    Private Shared Sub CleanVan(ByVal ParamArray vans() As String)
        For Each v As String In vans.Select(Function(x) x.Replace("'", "''"))
            Exec("DELETE FROM StockOnVan WHERE VanNo = '" & v & "'")
            Exec("DELETE FROM Van WHERE VanNo = '" & v & "'")
        Next
    End Sub

    ''' <summary>
    ''' Reinserting the item gives a known ItemDesc of "Desc " plus the code, which the joined reads
    ''' compare against, and the IsCase flag the caller asks for.
    ''' </summary>
    Private Shared Sub AddItem(ByVal code As String, Optional ByVal isCase As Integer = 0)
        Exec("DELETE FROM Item WHERE ItemCode = '" & code & "'")
        Exec("INSERT INTO Item(ItemCode, ItemDesc, IsCase) VALUES('" & code & "', 'Desc " & code & "', " & isCase & ")")
    End Sub

    ''' <summary>
    ''' OnhandAmt is derived as qty * 2.5, so qty 10 gives 25.0. PackSize is always 12.
    ''' </summary>
    Private Shared Function Line(ByVal van As String, ByVal item As String, ByVal qty As Integer) As StockOnVan.StockOnVanType
        Return New StockOnVan.StockOnVanType With {.VanNo = van, .ItemCode = item, .PackSize = 12, .OnhandQty = qty, .OnhandAmt = qty * 2.5, .NetCost = 2.5, .MaxStock = 100}
    End Function

    ''' <summary>
    ''' Returns Nothing when the van has no line for the item, which Assert.Null relies on. col can
    ''' be any SQL expression, such as a CONCAT of two columns.
    ''' </summary>
    Private Shared Function Qty(ByVal van As String, ByVal item As String, Optional ByVal col As String = "OnhandQty") As Object
        Return Scalar("SELECT " & col & " FROM StockOnVan WHERE VanNo = '" & van & "' AND ItemCode = '" & item & "'")
    End Function

    <Fact>
    Public Sub Stock_line_is_added_adjusted_read_and_deleted()
        CleanVan("PMT-V1")
        AddItem("PMT-VIT1")
        ' Earlier log rows for this van are cleared so that the single INSERT below gives a count
        ' of exactly 1.
        Exec("DELETE FROM UserLog WHERE CmdText LIKE '%''PMT-V1''%'")
        Dim s As New StockOnVan
        Assert.Equal(1S, s.AddStockOnVan(Line("PMT-V1", "PMT-VIT1", 10)))
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM UserLog WHERE Created = 1 AND CmdText LIKE '%INSERT INTO StockOnVan%''PMT-V1''%'")))
        ' The flag picks the direction: False subtracts and True adds, so 10 - 3 = 7, then 7 + 5 =
        ' 12.
        Assert.Equal(1S, s.UpdateOnhandQty("PMT-V1", "PMT-VIT1", 3, False))
        Assert.Equal(7, s.GetOnhandQty("PMT-V1", "PMT-VIT1"))
        Assert.Equal(1S, s.UpdateOnhandQty("PMT-V1", "PMT-VIT1", 5, True))
        Assert.Equal(12, s.GetOnhandQty("PMT-V1", "PMT-VIT1"))
        Dim adjusted As StockOnVan.StockOnVanType = Line("PMT-V1", "PMT-VIT1", 4)
        Assert.Equal(1S, s.AdjustStockOnVan(adjusted))
        Assert.Equal(4, s.GetOnhandQty("PMT-V1", "PMT-VIT1"))
        ' 25.0 is the 10 * 2.5 stored at the add, not 4 * 2.5 = 10.0 from the adjusted line.
        Assert.Equal(25.0, s.GetOnhandAmt("PMT-V1", "PMT-VIT1"))

        Dim edited As StockOnVan.StockOnVanType = Line("PMT-V1", "PMT-VIT1", 6)
        edited.PackSize = 24
        edited.DamageQty = 2
        Assert.Equal(1S, s.EditStockOnVan(edited))
        Dim row As DataRow = s.GetStockOnVan("PMT-V1").Tables("StockOnVan").Rows(0)
        Assert.Equal("Desc PMT-VIT1", row("ItemDesc"))
        Assert.Equal(6, CInt(row("OnhandQty")))
        ' The edit sent PackSize 24, yet 12 reads back, while OnhandQty 6 and DamageQty 2 were
        ' written.
        Assert.Equal(12, CInt(row("PackSize")))
        Assert.Equal(2, s.Get_DamageQty("PMT-V1", "PMT-VIT1"))
        Assert.Equal(1, s.GetStockOnVan("PMT-V1", "PMT-VIT1").Tables("StockOnVan").Rows.Count)

        Assert.Equal(1S, s.DeleteStockOnVan("PMT-V1", "PMT-VIT1"))
        Assert.Equal(0, s.GetStockOnVan("PMT-V1", "PMT-VIT1").Tables("StockOnVan").Rows.Count)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Relative_moves_create_missing_lines_only_when_allowed()
        CleanVan("PMT-V2")
        Dim s As New StockOnVan
        ' Neither call may create the missing line: Update_OnhandQty1 cannot, and Update_OnhandQty
        ' gets False as its last argument. Both return False and no row appears.
        Assert.False(s.Update_OnhandQty1("PMT-V2", "PMT-VIT2", 5, True))
        Assert.False(s.Update_OnhandQty("PMT-V2", "PMT-VIT2", 5, False, False))
        Assert.Null(Qty("PMT-V2", "PMT-VIT2"))
        ' A missing line starts from the signed change.
        Assert.True(s.Update_OnhandQty("PMT-V2", "PMT-VIT2", 5, False, True))
        ' The missing line was created from the subtracted change, so 0 - 5 = -5.
        Assert.Equal(-5, CInt(Qty("PMT-V2", "PMT-VIT2")))
        Assert.True(s.Update_OnhandQty("PMT-V2", "PMT-VIT2", 8, True, True))
        Assert.True(s.Update_OnhandQty1("PMT-V2", "PMT-VIT2", 1, False))
        ' -5 + 8 = 3, then subtracting 1 through Update_OnhandQty1 leaves 2.
        Assert.Equal(2, CInt(Qty("PMT-V2", "PMT-VIT2")))
        Assert.True(s.Update_DamageQty("PMT-V2", "PMT-VIT3", 4, True, True))
        Assert.True(s.Update_DamageQty("PMT-V2", "PMT-VIT3", 1, False, False))
        ' Adding damage to a missing line creates it with OnhandQty 0 and DamageQty 4. The second
        ' call finds the line, so it needs no create flag, and 4 - 1 = 3.
        Assert.Equal("0|3", Qty("PMT-V2", "PMT-VIT3", "CONCAT(OnhandQty, '|', DamageQty)"))

        ' Get_StockOnVan reads an existing line and gives defaults for a missing one; Save_StockOnVan
        ' updates or inserts accordingly.
        Dim found As StockOnVan.StockOnVanType = s.Get_StockOnVan("PMT-V2", "PMT-VIT2")
        Assert.True(found.IsRecord)
        ' The line made by a relative move reads PackSize 1, the same value a missing line gets as
        ' its default.
        Assert.Equal(1S, found.PackSize)
        found.OnhandQty += 10
        ' IsRecord is True, so this save updates the line, and 2 + 10 = 12.
        Assert.True(s.Save_StockOnVan(found))
        Dim missing As StockOnVan.StockOnVanType = s.Get_StockOnVan("PMT-V2", "PMT-VIT4")
        Assert.False(missing.IsRecord)
        Assert.Equal(1S, missing.PackSize)
        missing.OnhandQty = 9
        Assert.True(s.Save_StockOnVan(missing))
        Assert.True(s.Exist_StockOnVan("PMT-V2", "PMT-VIT4"))
        ' The range read returns the lines in ItemCode order with their quantities: 12, the 3
        ' lines' 0, and the 9 just inserted.
        Assert.Equal("PMT-VIT2|12,PMT-VIT3|0,PMT-VIT4|9",
                     String.Join(",", s.GetStockOnVanByVanRange("PMT-V2", "PMT-V2").Tables("StockOnVan").Rows.Cast(Of DataRow).Select(Function(r) r("ItemCode") & "|" & r("OnhandQty"))))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Warehouse_views_sum_the_warehouse_and_its_vans()
        CleanVan("PMT-VWH", "PMT-V3", "PMT-V4")
        ' PMT-VWH is the branch's warehouse, and both vans point to it through WHCode.
        Exec("INSERT INTO Van(VanNo, BranchCode, IsWarehouse, WHCode) VALUES('PMT-VWH', 'PMT-VB', 1, 'PMT-VWH'), ('PMT-V3', 'PMT-VB', 0, 'PMT-VWH'), ('PMT-V4', 'PMT-VB', 0, 'PMT-VWH')")
        AddItem("PMT-VIT5")
        AddItem("PMT-VIT6")
        Dim s As New StockOnVan
        Assert.Equal(1S, s.AddStockOnVan(Line("PMT-VWH", "PMT-VIT5", 10)))
        Assert.Equal(1S, s.AddStockOnVan(Line("PMT-V3", "PMT-VIT5", 3)))
        Assert.Equal(1S, s.AddStockOnVan(Line("PMT-V4", "PMT-VIT5", 4)))
        Assert.Equal(1S, s.AddStockOnVan(Line("PMT-V4", "PMT-VIT6", 0)))

        Dim all As DataTable = s.Select_StockOnWarehouse_View(New DataSet, "PMT-VWH").Tables("StockOnVan")
        ' WHOnhandQty is the warehouse's own 10. VanOnhandQty sums the vans, 3 + 4 = 7. PMT-VIT6
        ' gives no row here.
        Assert.Equal("PMT-VIT5|10|7", String.Join(",", all.Rows.Cast(Of DataRow).Select(Function(r) r("ItemCode") & "|" & r("WHOnhandQty") & "|" & r("VanOnhandQty"))))
        ' Naming a van narrows VanOnhandQty to that van alone, which gives 4.
        Dim one As DataRow = s.Select_StockOnWarehouse_View(New DataSet, "PMT-VWH", "PMT-V4").Tables("StockOnVan").Rows(0)
        Assert.Equal(4, CInt(one("VanOnhandQty")))
        Assert.Equal("PMT-VWH", s.Get_Warehouse_VanNo("PMT-VB"))
        ' Zero lines are left out of the van view.
        Assert.Equal(0, s.Select_StockOnVan_View(New DataSet, "PMT-V4").Tables("StockOnVan").Select("ItemCode = 'PMT-VIT6'").Length)
        ' The padded van number still matches, and both lines come back, including the zero one
        ' that the view leaves out.
        Assert.Equal(2, s.Select_StockOnVan(New DataSet, " PMT-V4 ").Tables("StockOnVan").Rows.Count)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Van_import_and_van_list_reads()
        CleanVan("PMT-V5", "PMT-V'6", "PMT-V7")
        AddItem("PMT-VIT7", 1)
        Dim s As New StockOnVan
        Dim van As New StockOnVan.VanType With {.VanNo = "PMT-V5", .VanDesc = "Van five", .CompanyID = "C1", .BranchCode = "B1", .PrefixCode = "P", .WHCode = "", .CarLicense = "", .Volume = 1.5}
        Assert.False(s.Exist_Van_IR("PMT-V5"))
        ' Updating a van that does not yet exist returns False.
        Assert.False(s.UpdateVan_Import(van))
        Assert.True(s.AddVan_Import(van))
        van.VanDesc = "Van 5"
        Assert.True(s.UpdateVan_Import(van))
        Assert.True(s.Exist_Van_IR("PMT-V5"))
        Assert.Equal("Van 5", Scalar("SELECT VanDesc FROM Van WHERE VanNo = 'PMT-V5'"))

        Assert.Equal(1S, s.AddStockOnVan_Import(Line("PMT-V5", "PMT-VIT7", 1)))
        Assert.True(s.Insert_StockOnVan(Line("PMT-V'6", "PMT-VIT7", 2)))
        Assert.True(s.Save_StockOnVan_Import(Line("PMT-V7", "PMT-VIT7", 3)))
        ' The PMT-V7 line was saved with 3, and adding 2 gives 5.
        Assert.Equal(1S, s.UpdateOnhandQty_Import("PMT-V7", "PMT-VIT7", 2, True))
        Dim upd As StockOnVan.StockOnVanType = Line("PMT-V5", "PMT-VIT7", 8)
        ' Update_StockOnVan sets the PMT-V5 line to 8, replacing the 1 from the import add.
        Assert.True(s.Update_StockOnVan(upd))
        ' The list takes plain, quoted and doubled-quote van numbers and skips empty items.
        Dim listed As DataTable = s.GetStockOnVanByVanRange_New("PMT-V5, 'PMT-V''6',,PMT-V7 ").Tables("StockOnVan")
        Assert.Equal("PMT-V'6|2,PMT-V5|8,PMT-V7|5", String.Join(",", listed.Rows.Cast(Of DataRow).Select(Function(r) r("VanNo") & "|" & r("OnhandQty"))))
        ' The item has IsCase 1, and all three vans hold a line of it.
        Assert.Equal(3, s.GetStockOnVanIsCase().Select("ItemCode = 'PMT-VIT7'").Length)
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
