Imports System.Globalization
Imports System.Threading

''' <summary>A caller of the Database base class, as the library's own classes are.</summary>
Friend Class DbProbe
    Inherits Database
    ''' <summary>
    ''' Sets the inherited cmdText and runs it, giving the affected row count, or -1 when the
    ''' statement fails, as the tests expect.
    ''' </summary>
    Public Function Run(ByVal sql As String) As Integer
        cmdText = sql
        Return Execute_NonQuery()
    End Function
    ''' <summary>
    ''' Fills a new DataSet under the table name T and returns that table.
    ''' </summary>
    Public Function Fill(ByVal sql As String) As DataTable
        Dim ds As New DataSet
        cmdText = sql
        Fill_DataSet(ds, "T")
        Return ds.Tables("T")
    End Function
    ''' <summary>
    ''' Exposes the inherited _ERR_MSG so a test can read the message of the last failure.
    ''' </summary>
    Public ReadOnly Property LastError As String
        Get
            Return _ERR_MSG
        End Get
    End Property
End Class

Public Class DatabaseTests
    Public Sub New()
        Connect()
    End Sub

    <Fact>
    Public Sub A_rolled_back_write_is_gone_and_a_committed_write_stays()
        Exec("DELETE FROM Company WHERE CompanyID IN ('DBT-R','DBT-C')")
        Dim db As New DbProbe
        db.BEGIN_TRANS()
        Assert.Equal(1, db.Run("INSERT INTO Company(CompanyID) VALUES('DBT-R')"))
        ' Inside the transaction the probe sees its own insert, while Scalar, outside it, still
        ' counts 0.
        Assert.Equal(1, CInt(db.Fill("SELECT COUNT(*) FROM Company WHERE CompanyID = 'DBT-R'").Rows(0)(0)))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM Company WHERE CompanyID = 'DBT-R'")))
        db.ROLLBACK_TRANS()
        ' Rollback and commit each end the transaction, so Exist_Transaction reads False
        ' afterwards.
        Assert.False(db.Exist_Transaction)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM Company WHERE CompanyID = 'DBT-R'")))

        db.BEGIN_TRANS()
        db.Run("INSERT INTO Company(CompanyID) VALUES('DBT-C')")
        db.COMMIT_TRANS()
        Assert.False(db.Exist_Transaction)
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM Company WHERE CompanyID = 'DBT-C'")))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Fill_and_execute_rewrite_for_MySQL_reopen_and_report_errors()
        Dim db As New DbProbe
        ' ISNULL and GETDATE are SQL Server functions. That they succeed here shows Fill and
        ' Execute_NonQuery reshape the statement for MySQL before running it.
        Assert.Equal("x", db.Fill("SELECT ISNULL(NULL,'x')").Rows(0)(0))
        Exec("DELETE FROM Company WHERE CompanyID = 'DBT-D'")
        Assert.Equal(1, db.Run("INSERT INTO Company(CompanyID) SELECT 'DBT-D' FROM DUAL WHERE GETDATE() > '2000-01-01'"))
        ' A failed statement gives -1 and keeps the driver's message.
        Assert.Equal(-1, db.Run("INSERT INTO NoSuchTable VALUES(1)"))
        Assert.Contains("nosuchtable", db.LastError.ToLower)
        ' A closed connection is opened again by the next command.
        Assert.False(db.Close_Connection())
        Assert.Equal(ConnectionState.Closed, db.ConnectionState)
        ' No explicit Open_Connection is called, so the Fill itself must reopen the connection.
        Assert.Equal(1, db.Fill("SELECT COUNT(*) FROM Company WHERE CompanyID = 'DBT-D'").Rows.Count)
        Assert.Equal(ConnectionState.Open, db.ConnectionState)
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub LANRERO_gives_dates_by_the_calendar_and_logs_a_login()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            ' th-TH takes the Thai Buddhist calendar by default, and GET_CALENDAR_TYPE must run
            ' again to pick up the change of culture.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("th-TH")
            LANRERO.GET_CALENDAR_TYPE()
            Assert.Equal(LANRERO.CalendarType.ThaiBuddhistCalendar, LANRERO.UseCalendar)
            ' The text carries the Gregorian year; the Thai calendar reads it 543 years on.
            Assert.Equal(New Date(2024, 3, 5), CV.DateStringEN("2024/03/05"))
            Assert.Equal(New Date(2024, 3, 5), CV.DateStringTH("05/03/2024"))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
            ' Runs again after the culture is restored so the shared UseCalendar does not stay
            ' Buddhist for other tests.
            LANRERO.GET_CALENDAR_TYPE()
        End Try
        Assert.Equal(LANRERO.CalendarType.GregorianCalendar, LANRERO.UseCalendar)
        Assert.Equal(New Date(2024, 3, 5), CV.DateStringEN("2024/03/05"))
        ' The escaped slash in the format keeps the separator a literal / whatever the culture's
        ' date separator is.
        Assert.Equal(Today.ToString("yyyy\/MM\/dd"), LANRERO.CurrentDate)
        Assert.Equal(Today.ToString("yyMMdd"), LANRERO.CurrentDate_YYMMDD(""))
        Assert.Matches("^\d\d:\d\d:\d\d$", LANRERO.CurrentTime_HHmmss)

        Dim task As New LANRERO.TaskRecord With {.MainMenu = "Sys", .TaskID = "T7", .ScreenName = "frmLogin"}
        Exec("DELETE FROM UserLog WHERE UserID = 'db-login'")
        ' The user ID is passed padded with spaces and is found by the unpadded 'db-login', so it
        ' is stored trimmed. The 1 after the action text ends up in Viewed.
        Assert.True(LANRERO.Save_Log_Login(" db-login ", task, "in", "login", 1, 0, 0, 0, 0))
        Dim row As DataRow = Query("SELECT * FROM UserLog WHERE UserID = 'db-login'").Rows(0)
        Assert.Equal("frmLogin", row("ScreenName"))
        Assert.Equal(1, CInt(row("Viewed")))
        ' Status N is stored although no status argument was passed.
        Assert.Equal("N", row("Status"))
    End Sub
End Class
