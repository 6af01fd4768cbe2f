''' <summary>
''' Checks SysConf against the shared database. The single SysConf settings row is added, read
''' through its one-value getters, edited with the change logged, and deleted. Checking_Detault_Data
''' seeds positions and the default van. SystemConf properties are saved encrypted and read back
''' decrypted, plain, as an integer, as rounding digits or as a timestamp. Each test deletes its own
''' rows first.
''' </summary>
Public Class SysConfTests
    Public Sub New()
        Connect()
    End Sub

    <Fact>
    Public Sub Settings_are_added_edited_and_read_back()
        Exec("DELETE FROM SysConf")
        Dim conf As New SysConf
        ' The quote in Password checks that saving escapes it. It reads back as it's.
        Dim rec As New SysConf.SysConfType With {.VATTYPE = "E", .TaxRate = 7, .SaftyFactor = 1.5, .Password = "it's",
            .TargetType = "A", .PromBy = "I", .DiscPromByItem1 = "D1", .NumOrder = 3, .IsHeadOffice = 1}
        Assert.Equal(1S, conf.AddSysConf(rec))
        Assert.Equal(7.0F, conf.GetVatRate())
        Assert.Equal("E", conf.GetVatType())
        Assert.Equal("A", conf.GetTargetType())
        Assert.Equal("I", conf.GetPromBy())
        Assert.Equal(1.5F, conf.GetSaftyFactor())
        Assert.Equal(3S, conf.GetNumOrder())
        Assert.Equal(1S, conf.GetIsHeadOffice())

        ' Only three fields change, so the values not changed here must survive the edit.
        rec.VATTYPE = "I" : rec.TaxRate = 10 : rec.NumOrder = 5
        Assert.Equal(1S, conf.EditSysConf(rec))
        Dim row As DataRow = conf.GetSysConf().Rows(0)
        Assert.Equal("I", row("VATTYPE"))
        Assert.Equal(10.0, CDbl(row("TaxRate")))
        Assert.Equal("it's", row("Password"))
        Assert.Equal("D1", row("DiscPromByItem1"))
        Assert.Equal(5, CInt(row("NumOrder")))
        ' The edit is logged as a Modified row whose command text starts with the new VATTYPE.
        Assert.Equal(1, CInt(Scalar("SELECT MAX(Modified) FROM UserLog WHERE CmdText LIKE 'UPDATE SysConf SET VATTYPE = ''I''%'")))
        Assert.True(conf.Delete_SysConf())
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM SysConf")))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Checking_Detault_Data_seeds_positions_only_into_an_empty_table_and_the_default_van()
        Exec("DELETE FROM Position")
        Exec("DELETE FROM Van WHERE VanNo = '000'")
        Dim conf As New SysConf
        conf.Checking_Detault_Data()
        ' Six positions are seeded into the empty table, and van 000 is added with the description
        ' Van Default.
        Assert.Equal(6, CInt(Scalar("SELECT COUNT(*) FROM Position")))
        Assert.Equal("Director Manager", Scalar("SELECT PositionName FROM Position WHERE PositionCode = 'P05'"))
        Assert.Equal("Van Default", Scalar("SELECT VanDesc FROM Van WHERE VanNo = '000'"))

        Exec("DELETE FROM Position WHERE PositionCode <> 'P01'")
        Exec("DELETE FROM Van WHERE VanNo = '000'")
        ' P01 is left so the table is not empty, and a second run adds no positions but recreates
        ' van 000.
        conf.Checking_Detault_Data()
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM Position")))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM Van WHERE VanNo = '000'")))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub SystemConf_values_are_saved_and_read_back_decrypted()
        Exec("DELETE FROM SystemConf WHERE PropertyName IN ('SC-Round','SC-Digits','SC-Stamp','DB_Version')")
        Dim conf As New SysConf
        Dim seq As Integer = conf.Get_MaxSeq()
        ' Get_MaxSeq gives the highest Seq plus 1, and 1 when the table is empty.
        Assert.Equal(CInt(Scalar("SELECT IFNULL(MAX(Seq),0) FROM SystemConf")) + 1, seq)
        Assert.False(conf.Exist_SystemConfig("SC-Round"))

        Dim rec As New SysConf.SystemConf
        ' For a missing property the read still succeeds, but IsRecord is False, so the save below
        ' inserts.
        Assert.True(conf.Get_SystemConf(rec, "SC-Round"))
        Assert.False(rec.IsRecord)
        rec.Seq = seq : rec.Value1 = Encrypt("2") : rec.Value2 = Encrypt("สอง") : rec.Value3 = ""
        Assert.True(conf.Save_SystemConf(rec))
        Assert.True(conf.Exist_SystemConfig("SC-Round"))
        Assert.True(conf.Get_SystemConf(rec, "SC-Round"))
        Assert.True(rec.IsRecord)
        Assert.Equal(seq, rec.Seq)
        ' IsRecord is now True, so this save updates the row and sets Value3.
        rec.Value1 = Encrypt("2") : rec.Value2 = Encrypt("สอง") : rec.Value3 = Encrypt("three")
        Assert.True(conf.Save_SystemConf(rec))
        Assert.Equal("2", conf.Get_SystemConfig_Value1("SC-Round"))
        Assert.Equal("สอง", conf.Get_SystemConfig_Value2("SC-Round"))
        Assert.Equal("three", conf.Get_SystemConfig_Value3("SC-Round"))
        Dim n As Integer
        conf.Get_SystemConfig_Value1_Integer("SC-Round", n)
        Assert.Equal(2, n)

        ' The rounding digits are stored plain; 0 or a missing value means 4.
        Exec("INSERT INTO SystemConf(Seq,PropertyName,Value1) VALUES(" & seq & ",'SC-Digits','2')")
        Assert.Equal(2, conf.Get_SystemConfig_Use_Round_Digit("SC-Digits", n))
        ' SC-None has no row, so the default of 4 digits applies.
        Assert.Equal(4, conf.Get_SystemConfig_Use_Round_Digit("SC-None", n))

        Exec("INSERT INTO SystemConf(Seq,PropertyName,Value1) VALUES(" & seq & ",'SC-Stamp','')")
        Assert.True(conf.Update_SystemConfig_Value1_GETDATE("SC-Stamp"))
        ' The value is stored as a plain date, and it starts with today.
        Assert.StartsWith(Today.ToString("yyyy-MM-dd"), conf.Get_SystemConfig_Value1_NoEncypt("SC-Stamp"))

        ' Get_DB_Version reads the DB_Version property and decrypts it.
        Exec("INSERT INTO SystemConf(Seq,PropertyName,Value1) VALUES(" & seq & ",'DB_Version','" & Encrypt("7.02.09") & "')")
        Assert.Equal("7.02.09", conf.Get_DB_Version())
        Dim ds As New DataSet
        Assert.True(conf.Select_SystemConf(ds))
        Assert.Equal(1, ds.Tables("SystemConfig").Select("PropertyName = 'SC-Stamp'").Length)
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
