''' <summary>
''' Integration tests over the database for salesmen, user accounts, user logs, groups and group
''' permissions. The constructor removes rows whose codes start with IT- or it- and seeds three
''' employees: a manager and two P01 employees. One of those employees reports to the manager and
''' the other to a manager code with no Employee row, which the login-scope checks rely on. AsLogin
''' swaps the shared login record for one call and restores it, because the security filters read
''' that record. Each test ends by asserting that no message box was shown.
''' </summary>
Public Class InternalTests
    Public Sub New()
        Connect()
        Exec("DELETE FROM Sales WHERE SalesNo LIKE 'IT-%'")
        Exec("DELETE FROM Employee WHERE EmpCode LIKE 'IT-%'")
        Exec("DELETE FROM EmpOfBranch WHERE EmpCode LIKE 'IT-%'")
        Exec("DELETE FROM UserAccount WHERE UserID LIKE 'it-%'")
        Exec("INSERT INTO Employee(EmpCode,EmpName,PositionCode,ManagerNo) VALUES('IT-M','Manee','P03',''),('IT-S1','Anan','P01','IT-M'),('IT-S2','Boon','P01','IT-X')")
    End Sub

    ''' <summary>Runs a call under the given login and puts the previous login back.</summary>
    Private Shared Sub AsLogin(ByVal groupID As String, ByVal empCode As String, ByVal action As Action)
        ' Saved before the swap so that Finally can restore it even when an assertion inside
        ' action throws; otherwise a failing test would leave later tests running under the test
        ' login.
        Dim saved As UserAccount.UserAccountRecord = mDeclaration.Login_Account
        mDeclaration.Login_Account = New UserAccount.UserAccountRecord With {.UserID = "it-user", .GroupID = groupID, .EmpCode = empCode}
        Try
            action()
        Finally
            mDeclaration.Login_Account = saved
        End Try
    End Sub

    ''' <summary>
    ''' The IT- prefix is handed to Codes so that only this test's rows end up in the comma-joined
    ''' string the assertions compare.
    ''' </summary>
    Private Shared Function SalesNos(ByVal t As DataTable) As String
        Return String.Join(",", Codes(t, "SalesNo", "IT-"))
    End Function

    <Fact>
    Public Sub Sales_are_saved_looked_up_and_limited_to_the_login()
        Dim sales As New Sales
        ' Both salesmen carry van IT-V1 but sit in different branches, which the van and branch
        ' lookups below depend on.
        Assert.True(sales.Save_Sales(New Sales.SalesType With {.SalesNo = "IT-S1", .SalesName = "Anan", .VanNo = "IT-V1", .BranchCode = "IT-B1", .UseGPS = 1}))
        Assert.True(sales.Save_Sales_Employee(New Sales.SalesType With {.SalesNo = "IT-S2", .SalesName = "Boon", .VanNo = "IT-V1", .BranchCode = "IT-B2", .Active = 1}))
        Dim rec As Sales.SalesType = sales.Get_Sales("IT-S1")
        Assert.True(rec.IsRecord)
        Assert.Equal("Anan", rec.SalesName)
        Assert.Equal(1S, rec.UseGPS)
        Assert.False(sales.Get_Sales("IT-none").IsRecord)
        Assert.True(sales.Exist_Salesman("IT-S2"))
        Assert.Equal("IT-V1", sales.Get_VanNo_BySales("IT-S1"))
        ' With two salesmen on IT-V1, these expectations pin the van lookup to IT-S1 and the
        ' duplicate check for the pair (IT-V1, IT-S1) to 1.
        Assert.Equal("IT-S1", sales.Get_Sales_ByVan("IT-V1"))
        Assert.Equal(1, sales.IsDuplicate_Van("IT-V1", "IT-S1"))
        Assert.Equal("IT-B2", sales.Get_BranchCode("IT-S2"))

        ' The manager is linked to both branches. An admin login lists both salesmen, but the
        ' manager's sales login sees only IT-S1, whose employee row reports to IT-M. IT-S2 reports
        ' to IT-X and stays out even though its branch IT-B2 is linked.
        Exec("INSERT INTO EmpOfBranch(EmpCode,BranchCode) VALUES('IT-M','IT-B1'),('IT-M','IT-B2')")
        AsLogin("admin", "", Sub() Assert.Equal("IT-S1,IT-S2", SalesNos(sales.Lookup_Sales(New DataSet).Tables("Sales"))))
        ' A manager sees the sales of the branches and employees under them.
        AsLogin("sales", "IT-M", Sub() Assert.Equal("IT-S1", SalesNos(sales.Lookup_Sales(New DataSet).Tables("Sales"))))
        AsLogin("sales", "IT-M",
            Sub()
                Dim sql As String = "SELECT SalesNo FROM Sales"
                ' The filter rewrites sql in place, so the query that follows returns only IT-S1,
                ' the same scope as Lookup_Sales above.
                Filter_Security_Sales(sql, True, "")
                Assert.Equal("IT-S1", SalesNos(Query(sql)))
                sql = "SELECT SalesNo FROM Sales WHERE SalesNo LIKE 'IT-%'"
                ' The branch filter returns True and keeps both salesmen, since both their
                ' branches are linked to the manager in EmpOfBranch.
                Assert.True(Filter_Security_Branch(sql, False, ""))
                Assert.Equal("IT-S1,IT-S2", SalesNos(Query(sql)))
            End Sub)
        ' The second argument is a ready-made SQL IN list; IT-S9 has no row, so only IT-S2 comes
        ' back.
        Assert.Equal("IT-S2", SalesNos(sales.Select_Sales_RPT(New DataSet, "'IT-S2',N'IT-S9'").Tables("Sales")))
        ' The returned value is the number of rows removed, 1 here.
        Assert.Equal(1, sales.DeleteSales("IT-S2"))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub User_accounts_are_saved_looked_up_and_logged()
        Dim users As New UserAccount
        ' The UserID carries a trailing space, and the lookups below that use it-user without the
        ' space still find the row.
        Dim rec As New UserAccount.UserAccountRecord With {.UserID = "it-user ", .UserName = "Manee", .Password = "pw", .GroupID = "IT-G", .Active = 1, .EmpCode = "IT-M", .DateExpired = "2030/01/01"}
        ' Verify_UserID is True while the ID is still free and False once the account is saved.
        Assert.True(users.Verify_UserID("it-user"))
        Assert.True(users.Save_UserAccount(rec))
        Assert.False(users.Verify_UserID("it-user"))
        rec = users.Get_UserAccount("it-user")
        Assert.True(rec.IsRecord)
        Assert.Equal("IT-G", rec.GroupID)
        Assert.Equal("it-user", users.Get_UserAccountID("IT-M"))
        Assert.Equal("Manee", users.Get_EmployeeName("IT-M"))
        rec.Active = 0 : rec.Password = "new"
        Assert.True(users.Save_UserAccount(rec))
        ' With Active saved as 0, the active-only lookup no longer finds the account.
        Assert.False(users.Get_UserAccount_Active("it-user").IsRecord)
        Assert.True(users.Change_UserID("it-user", "it-user2"))
        Assert.Equal("Manee", users.Get_UserAccountName("it-user2"))

        Dim logs As New UserLog
        ' The log is read under the old ID after the rename. Its last row must have Modified = 1
        ' and a LogDateTime of two-digit day, three-letter month, four-digit year and a time with
        ' seconds.
        Dim ds As DataSet = logs.Select_UserLog(New DataSet, "it-user")
        Dim row As DataRow = ds.Tables("UserLog").Rows(ds.Tables("UserLog").Rows.Count - 1)
        Assert.Matches("^\d\d \w{3} \d{4} \d\d:\d\d:\d\d$", CStr(row("LogDateTime")))
        Assert.Equal(1, CInt(row("Modified")))
        ' The account is deleted under its new ID together with the employee code, and the log
        ' delete then clears every row for the old ID, checked by the count of 0.
        Assert.True(users.Delete_UserAccount("it-user2", "IT-M"))
        Assert.True(logs.Delete_UserLog("it-user"))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM UserLog WHERE UserID = 'it-user'")))
        Assert.Empty(Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Groups_and_their_permissions_are_saved_and_looked_up()
        ' This test owns group IT-G and the IT- menus, so it clears them itself instead of in the
        ' constructor.
        Exec("DELETE FROM GroupAccount WHERE GroupID = 'IT-G'")
        Exec("DELETE FROM GroupPermission WHERE GroupID = 'IT-G'")
        Exec("DELETE FROM Menu WHERE MenuID LIKE 'IT-%'")
        Exec("INSERT INTO Menu(MenuID,Visible) VALUES('IT-M1',1),('IT-M2',1)")
        Dim groups As New GroupAccount
        Assert.False(groups.Exist_GroupAccount("IT-G"))
        Assert.True(groups.Save_GroupAccount(New GroupAccount.GroupAccountRecord With {.GroupID = "IT-G", .GroupName = "Testers", .Active = 1}))
        Dim g As GroupAccount.GroupAccountRecord = groups.Get_GroupAccount("IT-G")
        Assert.True(g.IsRecord)
        Assert.Equal("Testers", g.GroupName)
        Assert.True(groups.Exist_GroupAccount("IT-G"))
        ' IT-G was saved with Active = 1 and appears exactly once when the list is asked for with
        ' 1S.
        Assert.Equal(1, groups.Select_GroupAccount_Show(New DataSet, 1S).Tables("GroupAccount").Select("GroupID = 'IT-G'").Length)

        Dim perms As New GroupPermission
        Dim p As GroupPermission.GroupPermissionRecord = perms.Get_GroupPermission("IT-G", "IT-M1")
        ' The record for a missing pair comes back with IsRecord False, yet it is filled in and
        ' saved. The same Save call therefore adds the row the first time and, after the re-read,
        ' updates Approved on it.
        Assert.False(p.IsRecord)
        p.Viewed = 1
        Assert.True(perms.Save_GroupPermission(p))
        p = perms.Get_GroupPermission("IT-G", "IT-M1")
        Assert.True(p.IsRecord)
        p.Approved = 1
        Assert.True(perms.Save_GroupPermission(p))
        ' The overload without a group returns all permissions, so the check narrows them in
        ' memory to the one row with Approved = 1.
        Assert.Equal(1, perms.Select_GroupPermission(New DataSet).Tables("GroupPermission").Select("GroupID = 'IT-G' AND MenuID = 'IT-M1' AND Approved = 1").Length)
        ' Every menu is listed; one the group has no row for comes back empty.
        Dim t As DataTable = perms.Select_GroupPermission(New DataSet, "IT-G").Tables("GroupPermission")
        Assert.Equal(1, CInt(t.Select("MenuID = 'IT-M1'")(0)("Viewed")))
        ' IsDBNull is needed because the columns of the menu without a permission row arrive as
        ' DBNull, not as empty strings.
        Assert.True(IsDBNull(t.Select("MenuID = 'IT-M2'")(0)("GroupID")))
        ' Permissions are removed before the group itself, and both calls return True.
        Assert.True(groups.Delete_GroupPermission("IT-G"))
        Assert.True(groups.Delete_GroupAccount("IT-G"))
        Assert.Empty(Dialogs.Shown())
    End Sub
End Class
