''' <summary>Helpers for the master-data tests (i4a).</summary>
Friend Module MasterDataHelp
    ''' <summary>How many UserLog rows carry this statement with the given add/edit/delete flags.</summary>
    Function Logged(ByVal cmdLike As String, ByVal created As Integer, ByVal modified As Integer, ByVal deleted As Integer) As Integer
        Return CInt(Scalar("SELECT COUNT(*) FROM UserLog WHERE CmdText LIKE '%" & cmdLike & "%' AND Created = " & created &
                           " AND Modified = " & modified & " AND Deleted = " & deleted))
    End Function

    ''' <summary>The add, the edit and the delete of this code each left one UserLog row.</summary>
    Sub LoggedAddEditDelete(ByVal code As String)
        Assert.Equal({1, 1, 1}, {Logged(code, 1, 0, 0), Logged(code, 0, 1, 0), Logged(code, 0, 0, 1)})
    End Sub
End Module

''' <summary>L3 Provinces, L4 Amphurs, L5 Regions, L6 Areas.</summary>
Public Class LocationMasterTests
    Public Sub New()
        Connect()
        Exec("DELETE FROM Province WHERE ProvCode LIKE 'i4a%'")
        Exec("DELETE FROM Amphur WHERE AmphurCode LIKE 'i4a%'")
        Exec("DELETE FROM Region WHERE RegionCode LIKE 'i4a%'")
        Exec("DELETE FROM Area WHERE AreaCode LIKE 'i4a%'")
        Exec("DELETE FROM UserLog WHERE CmdText LIKE '%i4a%'")
        Dialogs.Shown()
    End Sub

    <Fact>
    Public Sub Province_add_read_edit_delete_and_lookups()
        Dim p As New Province
        Dim rec As New Province.ProvinceType With {.ProvCode = "i4aP1", .ProvDesc = "Chiang Mai", .AreaCode = "i4aA1"}
        Assert.Equal(1S, p.AddProvince(rec))
        Assert.Equal(1S, p.IsExist("i4aP1"))
        Assert.Equal("Chiang Mai", p.GetProvinceDesc("i4aP1"))
        Dim got As Province.ProvinceType = p.Get_Province("i4aP1")
        Assert.True(got.IsRecord)
        Assert.Equal("i4aA1", got.AreaCode)

        rec.ProvDesc = "Lamphun" : rec.AreaCode = "i4aA2"
        Assert.Equal(1S, p.EditProvince(rec))
        Assert.Equal("Lamphun", Col(p.GetProvince("i4aP1"), "ProvDesc").Single())
        Assert.Equal("i4aA2", Query("SELECT AreaCode FROM Province WHERE ProvCode = 'i4aP1'").Rows(0)(0))
        Assert.Contains("i4aP1", Col(p.GetProvinceAll(), "ProvCode"))
        Assert.Contains("i4aP1", Col(p.GetProvinceAll_SortByName(), "ProvCode"))
        Assert.Equal("Lamphun", Col(p.Select_Province_View(New DataSet, "i4aP1"), "ProvDesc").Single())
        Dim combo As List(Of String) = Col(p.Select_Province_Combobox_Select(New DataSet, True), "ProvCode")
        Assert.Equal({" #0Select", " #1ALL"}, combo.Take(2))
        Assert.Contains("i4aP1", combo)
        Assert.Equal(" #1ALL", Col(p.Select_Province_Combobox_SelectALL(New DataSet), "ProvCode")(0))

        Assert.Equal(1S, p.DeleteProvince("i4aP1"))
        Assert.Equal(0S, p.IsExist("i4aP1"))
        Assert.False(p.Get_Province("i4aP1").IsRecord)
        LoggedAddEditDelete("i4aP1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Province_import_variants_report_failures_through_ERR()
        Dim p As New Province
        Dim rec As New Province.ProvinceType With {.ProvCode = "i4aP2", .ProvDesc = "Nan"}
        Assert.True(p.AddProvince_Import(rec))
        Assert.Equal("", p.Get_Province("i4aP2").AreaCode)
        Assert.False(p.AddProvince_Import(rec))
        Assert.Contains("Duplicate entry", p.ERR)
        Assert.Equal(-1S, p.AddProvince(rec))
        rec.ProvDesc = "Phrae"
        Assert.True(p.EditProvince_Import(rec))
        Assert.Equal("Phrae", p.GetProvinceDesc("i4aP2"))
        p.ERR = "anything"
        Assert.Equal("anything", p.ERR)
        Assert.False(p.EditProvince_Import(New Province.ProvinceType With {.ProvCode = "i4aP9", .ProvDesc = "x"}))
        Assert.True(p.DeleteProvince_Import("i4aP2"))
        Assert.True(p.DeleteProvince_Import("i4aP2"))
        Assert.Equal(0S, p.DeleteProvince("i4aP2"))
        Assert.Equal(0, Logged("i4aP2", 1, 0, 0) + Logged("i4aP2", 0, 1, 0))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Amphur_add_read_edit_delete_and_lookups()
        Exec("INSERT INTO Province(ProvCode, ProvDesc) VALUES('i4aP3','Lampang'),('i4aP4','Phayao')")
        Dim a As New Amphur
        Dim rec As New Amphur.AmphurType With {.AmphurCode = "i4aM1", .AmphurDesc = "Mueang", .ProvCode = "i4aP3"}
        Assert.True(a.AddAmphur(rec))
        Assert.Equal(1S, a.IsExist("i4aM1"))
        Assert.Equal("Mueang", a.GetAmphurDesc("i4aM1"))
        Assert.Equal("i4aP3", Col(a.GetAmphur("i4aM1"), "ProvCode").Single())
        Assert.Equal("Lampang", Col(a.GetAmphur("i4aM1", "i4aP3"), "ProvDesc").Single())
        Assert.Contains("i4aM1", Col(a.GetAmphurAll(), "AmphurCode"))
        Assert.Equal({"i4aM1"}, Col(a.GetAmphurByProvince("i4aP3"), "AmphurCode"))
        Assert.Equal({"i4aM1"}, Col(a.GetAmphurByProvince_SortByName("i4aP3"), "AmphurCode"))
        Assert.Equal({" #0Select", " #1ALL", "i4aM1"}, Col(a.Select_Amphur_Combobox_Select(New DataSet, "i4aP3", True), "AmphurCode"))
        Assert.Equal({" #0Select", "i4aM1"}, Col(a.Select_Amphur_Combobox_Select(New DataSet, "i4aP3"), "AmphurCode"))

        rec.AmphurDesc = "Ngao" : rec.ProvCode = "i4aP4"
        Assert.True(a.EditAmphur(rec))
        Assert.Equal("Phayao", Col(a.GetAmphur("i4aM1", "i4aP4"), "ProvDesc").Single())
        Assert.Empty(a.GetAmphurByProvince("i4aP3").Tables(0).Rows)

        Assert.Equal(0S, a.DeleteAmphur("i4aM1", "i4aP3"))
        Assert.Equal(1S, a.DeleteAmphur("i4aM1", "i4aP4"))
        Assert.Equal(0S, a.IsExist("i4aM1"))
        LoggedAddEditDelete("i4aM1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Amphur_codes_repeat_across_provinces_and_the_import_variants_key_on_both()
        Dim a As New Amphur
        Dim r3 As New Amphur.AmphurType With {.AmphurCode = "i4aM2", .AmphurDesc = "One", .ProvCode = "i4aP5"}
        Dim r4 As New Amphur.AmphurType With {.AmphurCode = "i4aM2", .AmphurDesc = "Two", .ProvCode = "i4aP6"}
        Assert.True(a.AddAmphur_Import(r3))
        Assert.True(a.AddAmphur(r4))
        Assert.False(a.AddAmphur_Import(r3))
        Assert.Contains("Duplicate entry", a.ERR)
        Assert.False(a.AddAmphur(r3))

        r3.AmphurDesc = "Uno"
        Assert.True(a.EditAmphur_Import(r3))
        Assert.Equal("Two", Col(a.GetAmphurByProvince("i4aP6"), "AmphurDesc").Single())
        Assert.False(a.EditAmphur_Import(New Amphur.AmphurType With {.AmphurCode = "i4aM2", .AmphurDesc = "x", .ProvCode = "i4aP7"}))
        Assert.True(a.DeleteAmphur_Import("i4aM2", "i4aP7"))
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM Amphur WHERE AmphurCode = 'i4aM2'")))
        ' The SelectALL lookup runs on an instance that already ran other statements.
        Assert.Equal({" #1ALL", "i4aM2"}, Col(a.Select_Amphur_Combobox_SelectALL(New DataSet, "i4aP5"), "AmphurCode"))
        Assert.Equal({" #1ALL", "i4aM2"}, Col(a.Select_Amphur_Combobox_SelectALL(New DataSet, "i4aP6"), "AmphurCode"))

        Assert.Equal(2S, a.DeleteAmphur("i4aM2"))
        Assert.Equal(0, Logged("i4aM2", 0, 0, 1))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Region_add_read_edit_delete_and_lookups()
        Dim r As New Region
        Dim rec As New Region.RegionType With {.RegionCode = "i4aR1", .RegionDesc = "North", .CompanyID = "C1"}
        Assert.Equal(1S, r.AddRegion(rec))
        Assert.Equal(1S, r.IsExist("i4aR1"))
        Assert.Equal("North", r.GetRegionDesc("i4aR1"))
        Dim got As Region.RegionType = r.Get_Region("i4aR1")
        Assert.True(got.IsRecord)
        Assert.Equal("C1", got.CompanyID)
        Assert.Contains("i4aR1", Col(r.SelectRegionAll(), "RegionCode"))
        Assert.Contains("i4aR1", Col(r.SelectRegionAll_SortByName(), "RegionCode"))
        Assert.Contains("i4aR1", Col(r.Select_Region_View(New DataSet), "RegionCode"))

        rec.RegionDesc = "Northern"
        Assert.Equal(1S, r.EditRegion(rec))
        Assert.Equal("Northern", Col(r.SelectRegion("i4aR1"), "RegionDesc").Single())
        Assert.Equal("Northern", Col(r.Select_Region_View(New DataSet, "i4aR1"), "RegionDesc").Single())

        Assert.True(r.DeleteRegion("i4aR1"))
        Assert.Equal(0S, r.IsExist("i4aR1"))
        LoggedAddEditDelete("i4aR1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Region_import_variants_and_delete_by_company()
        Dim r As New Region
        Dim rec As New Region.RegionType With {.RegionCode = "i4aR2", .RegionDesc = "South", .CompanyID = "C1"}
        Assert.True(r.AddRegion_Import(rec))
        Assert.False(r.AddRegion_Import(rec))
        Assert.Contains("Duplicate entry", r.ERR)
        rec.RegionDesc = "Southern"
        Assert.True(r.EditRegion_Import(rec))
        Assert.Equal("Southern", r.GetRegionDesc("i4aR2"))
        Assert.False(r.EditRegion_Import(New Region.RegionType With {.RegionCode = "i4aR9"}))

        Assert.Equal(0S, r.DeleteRegion("i4aR2", "C2"))
        Assert.Equal(1S, r.IsExist("i4aR2"))
        Assert.Equal(1S, r.DeleteRegion("i4aR2", "C1"))
        Assert.Equal(0S, r.IsExist("i4aR2"))
        Assert.True(r.DeleteRegion_Import("i4aR2"))
        Assert.Equal(0, Logged("i4aR2", 1, 0, 0) + Logged("i4aR2", 0, 0, 1))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Area_add_read_edit_delete_and_lookups()
        Dim a As New Area
        Dim rec As New Area.AreaType With {.AreaCode = "i4aA1", .AreaDesc = "Zone 1"}
        Assert.Equal(1S, a.AddArea(rec))
        Assert.Equal(1S, a.IsExist("i4aA1"))
        Assert.Equal("Zone 1", a.GetAreaDesc("i4aA1"))
        rec.AreaDesc = "Zone One" : rec.RegionCode = "i4aR1"
        Assert.Equal(1S, a.EditArea(rec))
        Dim got As Area.AreaType = a.Get_Area("i4aA1")
        Assert.True(got.IsRecord)
        Assert.Equal("Zone One", got.AreaDesc)
        Assert.Equal("i4aR1", got.RegionCode)
        Assert.Equal("Zone One", Col(a.SelectArea("i4aA1"), "AreaDesc").Single())
        Assert.Contains("i4aA1", Col(a.SelectAreaAll(), "AreaCode"))
        Assert.Contains("i4aA1", Col(a.SelectAreaAll_SortByName(), "AreaCode"))
        Assert.Contains("i4aA1", Col(a.Select_Area_View(New DataSet), "AreaCode"))
        Assert.Equal("Zone One", Col(a.Select_Area_View(New DataSet, "i4aA1"), "AreaDesc").Single())
        Assert.True(a.DeleteArea("i4aA1"))
        Assert.False(a.Get_Area("i4aA1").IsRecord)

        ' The logging pair, with region and company.
        Dim rec2 As New Area.AreaType With {.AreaCode = "i4aA2", .AreaDesc = "Zone 2", .RegionCode = "i4aR1", .CompanyID = "C1"}
        Assert.True(a.Add_Area(rec2))
        rec2.AreaDesc = "Zone Two" : rec2.RegionCode = "i4aR2"
        Assert.True(a.Edit_Area(rec2))
        got = a.Get_Area("i4aA2")
        Assert.Equal({"Zone Two", "i4aR2", "C1"}, {got.AreaDesc, got.RegionCode, got.CompanyID})
        Assert.True(a.DeleteArea("i4aA2"))
        Assert.Equal(0S, a.IsExist("i4aA2"))
        LoggedAddEditDelete("i4aA2")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Area_edit_and_delete_by_company_and_the_import_variants()
        Dim a As New Area
        Dim rec As New Area.AreaType With {.AreaCode = "i4aA3", .AreaDesc = "Zone 3", .RegionCode = "i4aR1", .CompanyID = "C1"}
        Assert.True(a.AddArea_Import(rec))
        Assert.False(a.AddArea_Import(rec))
        Assert.Contains("Duplicate entry", a.ERR)
        Assert.Equal(0S, a.EditArea(New Area.AreaType With {.AreaCode = "i4aA3", .AreaDesc = "x", .CompanyID = "C2"}))
        Assert.Equal("Zone 3", a.GetAreaDesc("i4aA3"))
        rec.AreaDesc = "Zone Three"
        Assert.True(a.EditArea_Import(rec))
        Assert.Equal("Zone Three", a.GetAreaDesc("i4aA3"))
        Assert.False(a.EditArea_Import(New Area.AreaType With {.AreaCode = "i4aA9"}))
        Assert.False(a.Edit_Area(New Area.AreaType With {.AreaCode = "i4aA9"}))

        Assert.True(a.DeleteArea("i4aA3", "C2"))
        Assert.Equal(1S, a.IsExist("i4aA3"))
        Assert.True(a.DeleteArea("i4aA3", "C1"))
        Assert.Equal(0S, a.IsExist("i4aA3"))
        Assert.True(a.DeleteArea_Import("i4aA3"))
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
