' Wraps create, read, update and delete access to the product Class table, plus lookups of class
' codes used by Category, Item, van stock and salesman product groups. Every method builds its SQL
' text into the inherited cmdText field and then calls an inherited executor (Execute_NonQuery,
' Execute_Scalar_*, Fill_DataSet or Fill_DataTable), so cmdText must be set immediately before
' each call. Interactive methods report failures with a message box and write successful changes
' to Save_Log. The _Import variants stay silent and leave the failure text in _ERR, read back
' through ERR.
Option Compare Text
Option Explicit On
Option Strict On
Public Class ProductClass
    Inherits Database

    Public Structure ClassType
        Public ClassCode As String
        Public ClassName As String
        Friend CompanyID As String
    End Structure

    ''' <summary>
    ''' Holds the last failure message from the _Import methods; it is overwritten on each failure
    ''' and not cleared on success.
    ''' </summary>
    Dim _ERR As String

    Friend Property ERR() As String
        Get
            ERR = _ERR
        End Get
        Set(ByVal Value As String)
            _ERR = ""
        End Set
    End Property


    ''' <summary>
    ''' Returns the number of Class rows with this code, so 0 means absent. On an exception it shows
    ''' the message and returns 0, the default for Short.
    ''' </summary>
    Public Function IsExist(ByVal id As String) As Short
        Try
            cmdText = "select count(*) from Class where ClassCode =" & CSQ(id)
            IsExist = CShort(Execute_Scalar_Integer())
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one class and returns the affected row count, normally 1. The log entry is written
    ''' only when a row was inserted, and the position of the 1 among Save_Log's flag arguments
    ''' marks an add.
    ''' </summary>
    Public Function AddClass(ByVal record As ClassType) As Short

        Try
            cmdText = "INSERT INTO Class(ClassCode, ClassName)"
            cmdText &= " VALUES("
            cmdText &= CSQ(record.ClassCode)              ' ClassCode
            cmdText &= ", " & CSQ(record.ClassName)       ' ClassName
            cmdText &= ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not add new record to product class!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        AddClass = CShort(recordAffect)

    End Function

    ''' <summary>
    ''' Same insert as AddClass, but with no message box and no log. It returns True only when a row
    ''' was inserted. A zero count stores the inherited _ERR_MSG in _ERR, and an exception stores
    ''' its message.
    ''' </summary>
    Public Function AddClass_Import(ByVal record As ClassType) As Boolean

        Try
            cmdText = "INSERT INTO Class(ClassCode, ClassName)"
            cmdText &= " VALUES("
            cmdText &= CSQ(record.ClassCode)              ' ClassCode
            cmdText &= ", " & CSQ(record.ClassName)       ' ClassName
            cmdText &= ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                _ERR = _ERR_MSG
                Return False
            End If

        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Renames the class matched by ClassCode and returns the row count, so 0 means no such code.
    ''' ClassCode itself cannot change here because it is only used in the WHERE clause. The 1 in
    ''' the third flag position of Save_Log marks an edit.
    ''' </summary>
    Public Function EditClass(ByVal record As ClassType) As Short

        Try
            cmdText = "UPDATE Class SET"
            cmdText &= " ClassName = " & CSQ(record.ClassName)
            cmdText &= " WHERE ClassCode = " & CSQ(record.ClassCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not edit record to product class!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        EditClass = CShort(recordAffect)

    End Function
    ''' <summary>
    ''' Silent update for import: True when at least one row changed, otherwise False with the
    ''' reason in _ERR.
    ''' </summary>
    Public Function EditClass_Import(ByVal record As ClassType) As Boolean

        Try
            cmdText = "UPDATE Class SET"
            cmdText &= " ClassName = " & CSQ(record.ClassName)
            cmdText &= " WHERE ClassCode = " & CSQ(record.ClassCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                _ERR = _ERR_MSG
                Return False
            End If

        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True whenever the statement runs without an exception, including when no row
    ''' matched. The row count is not checked.
    ''' </summary>
    Public Function DeleteClass_Import(ByVal iClassCode As String) As Boolean

        Try
            cmdText = "DELETE FROM Class"
            cmdText &= " WHERE ClassCode = " & CSQ(iClassCode)

            recordAffect = Execute_NonQuery()
            DeleteClass_Import = True
        Catch ex As Exception
            _ERR = ex.Message
            DeleteClass_Import = False
        End Try

    End Function

    ''' <summary>
    ''' Counts Category rows that reference the class, giving callers a way to detect dependents
    ''' before deleting. The count stays 0 if the query throws.
    ''' </summary>
    Public Function IsClass_Exist_In_Cate(ByVal classID As String) As Short
        Dim dtmp As Integer
        Try
            cmdText = "select count(*) from Category where ClassCode =" & CSQ(classID)
            dtmp = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        IsClass_Exist_In_Cate = CShort(dtmp)
    End Function
    ''' <summary>
    ''' Counts Item rows that reference the class. As with the Category check, the result is 0 on
    ''' failure.
    ''' </summary>
    Public Function IsClass_Exist_In_Item(ByVal classID As String) As Short
        Dim dtmp As Integer
        Try
            cmdText = "select count(*) from Item where ClassCode =" & CSQ(classID)
            dtmp = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        IsClass_Exist_In_Item = CShort(dtmp)
    End Function

    ''' <summary>
    ''' Deletes the class without checking Category or Item references. It returns the affected row
    ''' count, and the 1 in the fourth flag position of Save_Log marks a delete.
    ''' </summary>
    Public Function DeleteClass(ByVal iClassCode As String) As Short

        Try
            cmdText = "DELETE FROM Class"
            cmdText &= " WHERE ClassCode = " & CSQ(iClassCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not delete record from product class!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        DeleteClass = CShort(recordAffect)

    End Function

    ''' <summary>
    ''' Returns the class name, or the initial empty string when the query throws.
    ''' </summary>
    Public Function GetClassName(ByVal iClassCode As String) As String
        Dim tmp As String
        tmp = ""

        Try
            cmdText = "SELECT ClassName FROM Class WHERE ClassCode = " & CSQ(iClassCode)
            tmp = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read class data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        GetClassName = tmp
    End Function

    ''' <summary>
    ''' Returns every class, ordered by code, in a DataSet table named "Class". On failure it
    ''' returns Nothing, so callers must test for Nothing before use.
    ''' </summary>
    Public Function GetClassAll() As DataSet

        Try
            cmdText = "SELECT ClassCode, ClassName FROM Class ORDER By ClassCode"

            Dim dsClass As New DataSet()
            Fill_DataSet(dsClass, "Class")

            Return dsClass
        Catch ex As Exception
            MessageBox.Show("Could not read class data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns a DataSet whose "Class" table holds zero or one row for the given code, or Nothing
    ''' on failure.
    ''' </summary>
    Public Function GetClass(ByVal iClassCode As String) As DataSet

        Try
            cmdText = "SELECT ClassCode, ClassName FROM Class WHERE ClassCode = " & CSQ(iClassCode)

            Dim dsClass As New DataSet()
            Fill_DataSet(dsClass, "Class")

            Return dsClass
        Catch ex As Exception
            MessageBox.Show("Could not read class data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fills the caller's DataSet and also returns it. The nested subqueries go from van stock with
    ''' OnhandQty &gt; 0 for this van, to those items, to their distinct classes. A class appears
    ''' only if some item of it is on hand on the van.
    ''' </summary>
    Friend Function Select_Class(ByRef dsData As DataSet, ByVal iVanNo As String) As DataSet
        Try
            cmdText = " SELECT ClassCode,ClassName FROM Class WHERE ClassCode IN " _
                    & "(SELECT DISTINCT ClassCode FROM Item WHERE ItemCode IN " _
                    & "(SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(iVanNo) _
                    & " AND OnhandQty > 0)) ORDER By ClassCode"

            Fill_DataSet(dsData, "Class")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Select_Class = dsData
    End Function

    ''' <summary>
    ''' Same chain as the two-argument overload. When iStockDamage is True the stock filter uses
    ''' DamageQty &gt; 0 instead of OnhandQty.
    ''' </summary>
    Friend Function Select_Class(ByRef dsData As DataSet, ByVal iVanNo As String, ByVal iStockDamage As Boolean) As DataSet
        Try
            cmdText = " SELECT ClassCode,ClassName FROM Class WHERE ClassCode IN (SELECT DISTINCT ClassCode FROM Item WHERE ItemCode IN (SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(iVanNo)
            If iStockDamage = True Then
                cmdText += " AND DamageQty > 0"
            Else
                cmdText += " AND OnhandQty > 0"
            End If
            ' Closes both nested IN subqueries opened in the first statement.
            cmdText += " ))"
            cmdText += " ORDER By ClassCode"

            Fill_DataSet(dsData, "Class")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Select_Class = dsData
    End Function


    ''' <summary>
    ''' Builds combo-box rows. A placeholder row comes first with Seq 0, an optional "all" row
    ''' follows with Seq 1, and then real classes with Seq 2. Ordering by Seq before ClassCode keeps
    ''' the special rows on top whatever codes exist. UNION also removes duplicate rows.
    ''' </summary>
    Friend Function Select_Class_Combo(ByRef dsData As DataSet, ByVal HaveAllSelect As Boolean) As DataSet
        Try
            cmdText = " SELECT ' #0Select' AS ClassCode,'== Select Class==' AS ClassName, 0 AS Seq"
            cmdText += " UNION "
            If HaveAllSelect = True Then
                cmdText += " SELECT ' #1ALL' AS ClassCode,'== Select All ==' AS ClassName, 1 AS Seq"
                cmdText += " UNION "
            End If
            cmdText += " SELECT ClassCode,ClassName, 2 AS Seq FROM Class"
            cmdText += " ORDER By Seq,ClassCode"
            Fill_DataSet(dsData, "Class")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Select_Class_Combo = dsData
    End Function

    ''' <summary>
    ''' Has no Seq column, so the placeholder row's position depends only on how ' #0Select' sorts
    ''' against the real ClassCode values.
    ''' </summary>
    Friend Function Select_Class_Combo(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT ' #0Select' AS ClassCode,'== Select Class==' AS ClassName UNION SELECT ClassCode,ClassName FROM Class ORDER By ClassCode"

            Call Fill_DataSet(dsData, "Class")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Select_Class_Combo = dsData
    End Function

    'Return DataTable for Lookup form
    Public Function Select_ClassLookup() As DataTable

        Try
            cmdText = "SELECT ClassCode, ClassName"
            cmdText &= " FROM Class"
            cmdText &= " ORDER BY ClassCode"

            Dim dtClass As New DataTable("Class")
            Fill_DataTable(dtClass, "Class")

            Return dtClass
        Catch ex As Exception
            MessageBox.Show("Could not read Class data!" & vbNewLine & ex.Message, "Select_ClassLookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet for reporting and returns True, or shows the error and returns
    ''' False.
    ''' </summary>
    Friend Function Select_Class_RPT(ByRef dsData As DataSet) As Boolean
        Try
            cmdText = " SELECT ClassCode,ClassName FROM Class ORDER By ClassCode"
            Fill_DataSet(dsData, "Class")
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Class_RPT", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists classes that have stocked items on the van and that belong to a product group tied to
    ''' the salesman's Sales row. The item joins ProductGroupDetail by ItemCode, then ProductGroup
    ''' by GroupCode. xStockDamage switches the stock test between DamageQty and OnhandQty.
    ''' </summary>
    Friend Function Select_Class_By_SalesmanProduct(ByRef dsData As DataSet, ByVal xSalesNo As String, ByVal xVanNo As String, ByVal xStockDamage As Boolean) As Boolean
        Try
            cmdText = " SELECT ClassCode,ClassName FROM Class WHERE ClassCode IN (SELECT DISTINCT ClassCode FROM Item INNER JOIN ProductGroupDetail PD ON Item.ItemCode = PD.ItemCode INNER JOIN ProductGroup PH ON PD.GroupCode = PH.GroupCode AND PH.GroupCode IN (SELECT GroupCode FROM Sales WHERE SalesNo = " & CSQ(xSalesNo) & ") WHERE Item.ItemCode IN ( SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(xVanNo)
            If xStockDamage = True Then
                cmdText += " AND DamageQty > 0"
            Else
                cmdText += " AND OnhandQty > 0"
            End If
            ' Closes the ItemCode IN and ClassCode IN subqueries; the Sales subquery was closed
            ' inline.
            cmdText += ")) ORDER By ClassCode"

            Fill_DataSet(dsData, "Class")
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

End Class
