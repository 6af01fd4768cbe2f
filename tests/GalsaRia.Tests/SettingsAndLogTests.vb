''' <summary>
''' Checks that LANRERO.Save_Log stores a UserLog row with the task's ID and screen, the created
''' flag 1, status N and the current date. It also checks that a SystemConf value that fails to
''' decrypt reads as empty through the decrypting getter but comes back unchanged through the plain
''' one.
''' </summary>
Public Class SettingsAndLogTests
    Public Sub New()
        Connect()
    End Sub

    <Fact>
    Public Sub Save_Log_writes_a_UserLog_row()
        Dim task As New LANRERO.TaskRecord With {.MainMenu = "Master", .TaskID = "T01", .ScreenName = "frmTest"}
        Assert.True(LANRERO.Save_Log(task, "changed", "SELECT 'log-marker'", 0, 1, 0, 0, 0))
        Dim row As DataRow = Query("SELECT * FROM UserLog WHERE CmdText = 'SELECT ''log-marker'''").Rows(0)
        Assert.Equal("T01", row("TaskID"))
        Assert.Equal("frmTest", row("ScreenName"))
        Assert.Equal(1, CInt(row("Created")))
        Assert.Equal("N", row("Status"))
        Assert.Equal(LANRERO.CurrentDate, row("LogDate"))
    End Sub

    <Fact>
    Public Sub A_value_that_does_not_decrypt_reads_as_empty()
        ' Deleting first keeps the INSERT from adding a second TestBroken row when the test runs
        ' again.
        Exec("DELETE FROM SystemConf WHERE PropertyName = 'TestBroken'")
        Exec("INSERT INTO SystemConf(Seq,PropertyName,Value1) VALUES(91,'TestBroken','not base64!')")
        Dim conf As New SysConf
        Assert.Equal("", conf.Get_SystemConfig_Value1("TestBroken"))
        Assert.Equal("not base64!", conf.Get_SystemConfig_Value1_NoEncypt("TestBroken"))
    End Sub
End Class
