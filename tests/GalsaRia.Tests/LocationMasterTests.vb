''' <summary>Helpers for the master-data tests (mst).</summary>
Friend Module MasterDataHelp
    ''' <summary>How many UserLog rows carry this statement with the given add/edit/delete flags.</summary>
    Function Logged(ByVal cmdLike As String, ByVal created As Integer, ByVal modified As Integer, ByVal deleted As Integer) As Integer
        ' The statement is built by concatenation, so cmdLike must not hold a single quote. The
        ' text matches anywhere in CmdText, and each flag must equal its value exactly. For
        ' example, Logged("mstP1", 1, 0, 0) counts rows that mention mstP1 with Created = 1,
        ' Modified = 0 and Deleted = 0.
        Return CInt(Scalar("SELECT COUNT(*) FROM UserLog WHERE CmdText LIKE '%" & cmdLike & "%' AND Created = " & created &
                           " AND Modified = " & modified & " AND Deleted = " & deleted))
    End Function

    ''' <summary>The add, the edit and the delete of this code each left one UserLog row.</summary>
    Sub LoggedAddEditDelete(ByVal code As String)
        ' The three counts are compared as one array so that a failure shows all of them at once.
        Assert.Equal({1, 1, 1}, {Logged(code, 1, 0, 0), Logged(code, 0, 1, 0), Logged(code, 0, 0, 1)})
    End Sub
End Module

''' <summary>Provinces, amphurs, regions and areas.</summary>
Public Class LocationMasterTests
    Public Sub New()
        Connect()
        ' Clears rows from earlier runs by the mst prefix; the Dialogs call below drops captions
        ' from before this test.
        Exec("DELETE FROM Province WHERE ProvCode LIKE 'mst%'")
        Exec("DELETE FROM Amphur WHERE AmphurCode LIKE 'mst%'")
        Exec("DELETE FROM Region WHERE RegionCode LIKE 'mst%'")
        Exec("DELETE FROM Area WHERE AreaCode LIKE 'mst%'")
        Exec("DELETE FROM UserLog WHERE CmdText LIKE '%mst%'")
        Dialogs.Shown()
    End Sub

    <Fact>
    Public Sub Province_add_read_edit_delete_and_lookups()
        Dim p As New Province
        ' No Area row exists for mstA1; the province is saved with that code anyway and reads it
        ' back.
        Dim rec As New Province.ProvinceType With {.ProvCode = "mstP1", .ProvDesc = "Chiang Mai", .AreaCode = "mstA1"}
        Assert.Equal(1S, p.AddProvince(rec))
        Assert.Equal(1S, p.IsExist("mstP1"))
        Assert.Equal("Chiang Mai", p.GetProvinceDesc("mstP1"))
        Dim got As Province.ProvinceType = p.Get_Province("mstP1")
        Assert.True(got.IsRecord)
        Assert.Equal("mstA1", got.AreaCode)

        rec.ProvDesc = "Lamphun" : rec.AreaCode = "mstA2"
        Assert.Equal(1S, p.EditProvince(rec))
        Assert.Equal("Lamphun", Col(p.GetProvince("mstP1"), "ProvDesc").Single())
        ' Reads the table directly to confirm the edit also wrote AreaCode, not only the
        ' description.
        Assert.Equal("mstA2", Query("SELECT AreaCode FROM Province WHERE ProvCode = 'mstP1'").Rows(0)(0))
        Assert.Contains("mstP1", Col(p.GetProvinceAll(), "ProvCode"))
        Assert.Contains("mstP1", Col(p.GetProvinceAll_SortByName(), "ProvCode"))
        Assert.Equal("Lamphun", Col(p.Select_Province_View(New DataSet, "mstP1"), "ProvDesc").Single())
        ' With True the combo starts with both placeholder rows, while the SelectALL variant
        ' starts with " #1ALL" alone.
        Dim combo As List(Of String) = Col(p.Select_Province_Combobox_Select(New DataSet, True), "ProvCode")
        Assert.Equal({" #0Select", " #1ALL"}, combo.Take(2))
        Assert.Contains("mstP1", combo)
        Assert.Equal(" #1ALL", Col(p.Select_Province_Combobox_SelectALL(New DataSet), "ProvCode")(0))

        Assert.Equal(1S, p.DeleteProvince("mstP1"))
        Assert.Equal(0S, p.IsExist("mstP1"))
        ' After the delete, the record getter returns IsRecord False.
        Assert.False(p.Get_Province("mstP1").IsRecord)
        LoggedAddEditDelete("mstP1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Province_import_variants_report_failures_through_ERR()
        Dim p As New Province
        Dim rec As New Province.ProvinceType With {.ProvCode = "mstP2", .ProvDesc = "Nan"}
        Assert.True(p.AddProvince_Import(rec))
        ' The import add leaves AreaCode unset, and it reads back as an empty string.
        Assert.Equal("", p.Get_Province("mstP2").AreaCode)
        Assert.False(p.AddProvince_Import(rec))
        Assert.Contains("Duplicate entry", p.ERR)
        ' The Short-returning add reports the duplicate as -1, while the import variant returns
        ' False and puts the text in ERR.
        Assert.Equal(-1S, p.AddProvince(rec))
        rec.ProvDesc = "Phrae"
        Assert.True(p.EditProvince_Import(rec))
        Assert.Equal("Phrae", p.GetProvinceDesc("mstP2"))
        ' ERR can be set from outside and reads back unchanged.
        p.ERR = "anything"
        Assert.Equal("anything", p.ERR)
        ' A code with no row makes the import edit return False.
        Assert.False(p.EditProvince_Import(New Province.ProvinceType With {.ProvCode = "mstP9", .ProvDesc = "x"}))
        Assert.True(p.DeleteProvince_Import("mstP2"))
        ' The import delete returns True again once the row is gone, whereas DeleteProvince then
        ' reports 0.
        Assert.True(p.DeleteProvince_Import("mstP2"))
        Assert.Equal(0S, p.DeleteProvince("mstP2"))
        ' Neither the import add nor the import edit left a log row.
        Assert.Equal(0, Logged("mstP2", 1, 0, 0) + Logged("mstP2", 0, 1, 0))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Amphur_add_read_edit_delete_and_lookups()
        ' Two provinces give the amphur somewhere to move to and a province description for the
        ' lookups to return.
        Exec("INSERT INTO Province(ProvCode, ProvDesc) VALUES('mstP3','Lampang'),('mstP4','Phayao')")
        Dim a As New Amphur
        Dim rec As New Amphur.AmphurType With {.AmphurCode = "mstM1", .AmphurDesc = "Mueang", .ProvCode = "mstP3"}
        ' Unlike the other masters, AddAmphur and EditAmphur return Boolean.
        Assert.True(a.AddAmphur(rec))
        Assert.Equal(1S, a.IsExist("mstM1"))
        Assert.Equal("Mueang", a.GetAmphurDesc("mstM1"))
        Assert.Equal("mstP3", Col(a.GetAmphur("mstM1"), "ProvCode").Single())
        ' The lookup by amphur and province also returns the description of province mstP3.
        Assert.Equal("Lampang", Col(a.GetAmphur("mstM1", "mstP3"), "ProvDesc").Single())
        Assert.Contains("mstM1", Col(a.GetAmphurAll(), "AmphurCode"))
        Assert.Equal({"mstM1"}, Col(a.GetAmphurByProvince("mstP3"), "AmphurCode"))
        Assert.Equal({"mstM1"}, Col(a.GetAmphurByProvince_SortByName("mstP3"), "AmphurCode"))
        Assert.Equal({" #0Select", " #1ALL", "mstM1"}, Col(a.Select_Amphur_Combobox_Select(New DataSet, "mstP3", True), "AmphurCode"))
        ' Without True only " #0Select" precedes the codes.
        Assert.Equal({" #0Select", "mstM1"}, Col(a.Select_Amphur_Combobox_Select(New DataSet, "mstP3"), "AmphurCode"))

        rec.AmphurDesc = "Ngao" : rec.ProvCode = "mstP4"
        Assert.True(a.EditAmphur(rec))
        Assert.Equal("Phayao", Col(a.GetAmphur("mstM1", "mstP4"), "ProvDesc").Single())
        Assert.Empty(a.GetAmphurByProvince("mstP3").Tables(0).Rows)

        ' Deleting under the old province removes nothing and returns 0, because after the edit
        ' the amphur belongs to mstP4.
        Assert.Equal(0S, a.DeleteAmphur("mstM1", "mstP3"))
        Assert.Equal(1S, a.DeleteAmphur("mstM1", "mstP4"))
        Assert.Equal(0S, a.IsExist("mstM1"))
        LoggedAddEditDelete("mstM1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Amphur_codes_repeat_across_provinces_and_the_import_variants_key_on_both()
        Dim a As New Amphur
        Dim r3 As New Amphur.AmphurType With {.AmphurCode = "mstM2", .AmphurDesc = "One", .ProvCode = "mstP5"}
        Dim r4 As New Amphur.AmphurType With {.AmphurCode = "mstM2", .AmphurDesc = "Two", .ProvCode = "mstP6"}
        ' The same amphur code under two provinces is accepted, so the pair is the key. Adding
        ' mstM2 under mstP5 again fails both ways: the import add returns False with ERR set, and
        ' AddAmphur returns False.
        Assert.True(a.AddAmphur_Import(r3))
        Assert.True(a.AddAmphur(r4))
        Assert.False(a.AddAmphur_Import(r3))
        Assert.Contains("Duplicate entry", a.ERR)
        Assert.False(a.AddAmphur(r3))

        r3.AmphurDesc = "Uno"
        ' Editing by the pair changes only the mstP5 row; the mstP6 row keeps its own description.
        Assert.True(a.EditAmphur_Import(r3))
        Assert.Equal("Two", Col(a.GetAmphurByProvince("mstP6"), "AmphurDesc").Single())
        ' No row exists for mstM2 under mstP7. The edit returns False, and the delete for the same
        ' pair returns True but removes nothing, leaving both mstM2 rows.
        Assert.False(a.EditAmphur_Import(New Amphur.AmphurType With {.AmphurCode = "mstM2", .AmphurDesc = "x", .ProvCode = "mstP7"}))
        Assert.True(a.DeleteAmphur_Import("mstM2", "mstP7"))
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM Amphur WHERE AmphurCode = 'mstM2'")))
        ' The SelectALL lookup runs on an instance that already ran other statements.
        Assert.Equal({" #1ALL", "mstM2"}, Col(a.Select_Amphur_Combobox_SelectALL(New DataSet, "mstP5"), "AmphurCode"))
        Assert.Equal({" #1ALL", "mstM2"}, Col(a.Select_Amphur_Combobox_SelectALL(New DataSet, "mstP6"), "AmphurCode"))

        ' Deleting by code alone removes both rows and returns 2, and no delete row for mstM2 is
        ' counted in the log.
        Assert.Equal(2S, a.DeleteAmphur("mstM2"))
        Assert.Equal(0, Logged("mstM2", 0, 0, 1))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Region_add_read_edit_delete_and_lookups()
        Dim r As New Region
        ' CompanyID is stored with the region and read back by Get_Region.
        Dim rec As New Region.RegionType With {.RegionCode = "mstR1", .RegionDesc = "North", .CompanyID = "C1"}
        Assert.Equal(1S, r.AddRegion(rec))
        Assert.Equal(1S, r.IsExist("mstR1"))
        Assert.Equal("North", r.GetRegionDesc("mstR1"))
        Dim got As Region.RegionType = r.Get_Region("mstR1")
        Assert.True(got.IsRecord)
        Assert.Equal("C1", got.CompanyID)
        Assert.Contains("mstR1", Col(r.SelectRegionAll(), "RegionCode"))
        Assert.Contains("mstR1", Col(r.SelectRegionAll_SortByName(), "RegionCode"))
        Assert.Contains("mstR1", Col(r.Select_Region_View(New DataSet), "RegionCode"))

        rec.RegionDesc = "Northern"
        Assert.Equal(1S, r.EditRegion(rec))
        Assert.Equal("Northern", Col(r.SelectRegion("mstR1"), "RegionDesc").Single())
        Assert.Equal("Northern", Col(r.Select_Region_View(New DataSet, "mstR1"), "RegionDesc").Single())

        ' The one-argument DeleteRegion returns Boolean, while the overload with a company returns
        ' a row count.
        Assert.True(r.DeleteRegion("mstR1"))
        Assert.Equal(0S, r.IsExist("mstR1"))
        LoggedAddEditDelete("mstR1")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Region_import_variants_and_delete_by_company()
        Dim r As New Region
        Dim rec As New Region.RegionType With {.RegionCode = "mstR2", .RegionDesc = "South", .CompanyID = "C1"}
        Assert.True(r.AddRegion_Import(rec))
        Assert.False(r.AddRegion_Import(rec))
        Assert.Contains("Duplicate entry", r.ERR)
        rec.RegionDesc = "Southern"
        Assert.True(r.EditRegion_Import(rec))
        Assert.Equal("Southern", r.GetRegionDesc("mstR2"))
        Assert.False(r.EditRegion_Import(New Region.RegionType With {.RegionCode = "mstR9"}))

        ' With company C2 nothing matches and 0 is returned; with C1, the region's own company,
        ' the row is removed.
        Assert.Equal(0S, r.DeleteRegion("mstR2", "C2"))
        Assert.Equal(1S, r.IsExist("mstR2"))
        Assert.Equal(1S, r.DeleteRegion("mstR2", "C1"))
        Assert.Equal(0S, r.IsExist("mstR2"))
        ' The import delete still returns True for the row that is already gone.
        Assert.True(r.DeleteRegion_Import("mstR2"))
        ' The import add and the delete by company leave no add or delete rows in the log for
        ' mstR2.
        Assert.Equal(0, Logged("mstR2", 1, 0, 0) + Logged("mstR2", 0, 0, 1))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Area_add_read_edit_delete_and_lookups()
        Dim a As New Area
        Dim rec As New Area.AreaType With {.AreaCode = "mstA1", .AreaDesc = "Zone 1"}
        Assert.Equal(1S, a.AddArea(rec))
        Assert.Equal(1S, a.IsExist("mstA1"))
        Assert.Equal("Zone 1", a.GetAreaDesc("mstA1"))
        ' The edit also sets RegionCode, which was empty when the area was added.
        rec.AreaDesc = "Zone One" : rec.RegionCode = "mstR1"
        Assert.Equal(1S, a.EditArea(rec))
        Dim got As Area.AreaType = a.Get_Area("mstA1")
        Assert.True(got.IsRecord)
        Assert.Equal("Zone One", got.AreaDesc)
        Assert.Equal("mstR1", got.RegionCode)
        Assert.Equal("Zone One", Col(a.SelectArea("mstA1"), "AreaDesc").Single())
        Assert.Contains("mstA1", Col(a.SelectAreaAll(), "AreaCode"))
        Assert.Contains("mstA1", Col(a.SelectAreaAll_SortByName(), "AreaCode"))
        Assert.Contains("mstA1", Col(a.Select_Area_View(New DataSet), "AreaCode"))
        Assert.Equal("Zone One", Col(a.Select_Area_View(New DataSet, "mstA1"), "AreaDesc").Single())
        ' The one-argument DeleteArea returns Boolean.
        Assert.True(a.DeleteArea("mstA1"))
        Assert.False(a.Get_Area("mstA1").IsRecord)

        ' The logging pair, with region and company.
        Dim rec2 As New Area.AreaType With {.AreaCode = "mstA2", .AreaDesc = "Zone 2", .RegionCode = "mstR1", .CompanyID = "C1"}
        ' Add_Area and Edit_Area return Boolean and also carry region and company; their add and
        ' edit, plus the delete, each leave one log row.
        Assert.True(a.Add_Area(rec2))
        rec2.AreaDesc = "Zone Two" : rec2.RegionCode = "mstR2"
        Assert.True(a.Edit_Area(rec2))
        got = a.Get_Area("mstA2")
        Assert.Equal({"Zone Two", "mstR2", "C1"}, {got.AreaDesc, got.RegionCode, got.CompanyID})
        Assert.True(a.DeleteArea("mstA2"))
        Assert.Equal(0S, a.IsExist("mstA2"))
        LoggedAddEditDelete("mstA2")
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Area_edit_and_delete_by_company_and_the_import_variants()
        Dim a As New Area
        Dim rec As New Area.AreaType With {.AreaCode = "mstA3", .AreaDesc = "Zone 3", .RegionCode = "mstR1", .CompanyID = "C1"}
        Assert.True(a.AddArea_Import(rec))
        Assert.False(a.AddArea_Import(rec))
        Assert.Contains("Duplicate entry", a.ERR)
        ' Under company C2 the edit updates nothing and returns 0, so the description keeps its
        ' old value.
        Assert.Equal(0S, a.EditArea(New Area.AreaType With {.AreaCode = "mstA3", .AreaDesc = "x", .CompanyID = "C2"}))
        Assert.Equal("Zone 3", a.GetAreaDesc("mstA3"))
        rec.AreaDesc = "Zone Three"
        Assert.True(a.EditArea_Import(rec))
        Assert.Equal("Zone Three", a.GetAreaDesc("mstA3"))
        Assert.False(a.EditArea_Import(New Area.AreaType With {.AreaCode = "mstA9"}))
        ' Edit_Area also returns False for a code with no row.
        Assert.False(a.Edit_Area(New Area.AreaType With {.AreaCode = "mstA9"}))

        ' The delete by company returns True for C2 even though the row stays; only the existence
        ' checks show that C1 alone removes it.
        Assert.True(a.DeleteArea("mstA3", "C2"))
        Assert.Equal(1S, a.IsExist("mstA3"))
        Assert.True(a.DeleteArea("mstA3", "C1"))
        Assert.Equal(0S, a.IsExist("mstA3"))
        ' The import delete returns True for a row that is already gone.
        Assert.True(a.DeleteArea_Import("mstA3"))
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
