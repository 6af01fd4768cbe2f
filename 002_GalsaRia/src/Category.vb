Option Compare Text
Option Explicit On
Imports VB = Microsoft.VisualBasic
Public Class Category : Inherits Database
    ''' <summary>
    ''' Holds the last error text left by the _Import methods, which report failure this way instead
    ''' of showing a message box, so a caller reads it after one of them returns False.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal Value As String)
            _ERR = Value
            End Set
        End Property

    Private _ERR As String
    ''' <summary>
    ''' One category row: the first three fields map to the Category columns used in the statements
    ''' below, with CategoryCode as the key that the WHERE clauses match on. CompanyID is not part
    ''' of any statement built in this class.
    ''' </summary>
    Public Structure CategoryType
        Dim CategoryCode As String
        Dim CategoryName As String
        Dim ClassCode As String
        Friend CompanyID As String
    End Structure
    ''' <summary>
    ''' Counts Category rows with the given code, so callers can test for a duplicate before
    ''' AddCategory. If the query throws, the message is shown and the function falls through with
    ''' its default of 0, so a failed check reads as "does not exist". The Integer result is
    ''' narrowed to Short, so a count above 32767 fails the conversion and is reported the same way.
    ''' </summary>
    Public Function IsExist(ByVal id As String) As Short
        Try
            cmdText = "select count(*) from Category where CategoryCode =" & CSQ(id)
            IsExist = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the number of rows inserted: 1 on success, 0 when nothing was inserted. The log is
    ''' written only when a row was actually inserted, and it records the exact SQL text; this
    ''' insert logs with the flag in the second of the five numeric positions.
    ''' </summary>
    Public Function AddCategory(ByVal record As CategoryType) As Short
        Try
            'product category insert clause
            cmdText = "INSERT INTO Category(CategoryCode, CategoryName, ClassCode)"
            cmdText = cmdText & " VALUES("
            cmdText = cmdText & CSQ(record.CategoryCode)
            cmdText = cmdText & ", " & CSQ(record.CategoryName)
            cmdText = cmdText & ", " & CSQ(record.ClassCode)
            cmdText = cmdText & ")"
            ' Execute_NonQuery takes no SQL argument, so cmdText must hold the finished statement
            ' before this call; every method here follows that order of building cmdText first,
            ' then executing.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                'Save log
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not add new record to product category!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CShort(recordAffect)
    End Function
    ''' <summary>
    ''' Runs the same insert as AddCategory, but without a log entry or message box. It returns True
    ''' or False and leaves the reason in ERR: _ERR_MSG when no row was inserted, or the exception
    ''' text when the statement threw.
    ''' </summary>
    Public Function AddCategory_Import(ByVal record As CategoryType) As Boolean
        Try
            'product category insert clause
            cmdText = "INSERT INTO Category(CategoryCode, CategoryName, ClassCode)"
            cmdText = cmdText & " VALUES("
            cmdText = cmdText & CSQ(record.CategoryCode)
            cmdText = cmdText & ", " & CSQ(record.CategoryName)
            cmdText = cmdText & ", " & CSQ(record.ClassCode)
            cmdText = cmdText & ")"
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
    ''' Updates the name and class of the row found by CategoryCode. The code itself is only matched
    ''' and is never changed, so renaming a code needs DeleteCategory followed by AddCategory. Zero
    ''' is returned when no row has that code, and a successful update logs with the flag in the
    ''' third numeric position.
    ''' </summary>
    Public Function EditCategory(ByVal record As CategoryType) As Short
        Try
            cmdText = "UPDATE Category SET"
            cmdText = cmdText & " CategoryName = " & CSQ(record.CategoryName)
            cmdText = cmdText & ", ClassCode = " & CSQ(record.ClassCode)
            cmdText = cmdText & " WHERE CategoryCode = " & CSQ(record.CategoryCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                'Save log
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to product category!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CShort(recordAffect)
    End Function
    ''' <summary>
    ''' Moves the items of one category from the old class to the new one. It only touches Item rows
    ''' that match both the category and the old class. Example: with category C1, old class A and
    ''' new class B, items (C1, A) become (C1, B), while an item (C1, X) stays unchanged.
    ''' EditCategory does not do this itself, so the Item table keeps the old class unless this is
    ''' also called. The log uses the same update flag pattern as EditCategory.
    ''' </summary>
    Public Function ChangeClass_In_Item(ByVal _NewClassCode As String, ByVal _OldClassCode As String, ByVal _CategoryCode As String) As Short
        Try
            cmdText = "UPDATE Item SET"
            cmdText = cmdText & " ClassCode = " & CSQ(_NewClassCode)
            cmdText = cmdText & " WHERE CategoryCode = " & CSQ(_CategoryCode)
            cmdText = cmdText & " AND ClassCode = " & CSQ(_OldClassCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                'Save log
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to product category!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CShort(recordAffect)
    End Function
    ''' <summary>
    ''' Runs the same update as EditCategory, but reports through the Boolean result and ERR instead
    ''' of a log entry and message box. If no row has the code, it returns False with _ERR_MSG.
    ''' </summary>
    Public Function EditCategory_Import(ByVal record As CategoryType) As Boolean
        Try
            cmdText = "UPDATE Category SET"
            cmdText = cmdText & " CategoryName = " & CSQ(record.CategoryName)
            cmdText = cmdText & ", ClassCode = " & CSQ(record.ClassCode)
            cmdText = cmdText & " WHERE CategoryCode = " & CSQ(record.CategoryCode)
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
    ''' Unlike the other _Import methods, this returns True whenever the statement runs, including
    ''' when no row matched. False comes only from an exception, whose text is left in ERR.
    ''' </summary>
    Public Function DeleteCategory_Import(ByVal iCategoryCode As String) As Boolean
        Try
            cmdText = "DELETE FROM Category"
            cmdText = cmdText & " WHERE CategoryCode = " & CSQ(iCategoryCode)
            recordAffect = Execute_NonQuery()
            Return True
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the number of Item rows that still use the category, so a caller can test it before
    ''' DeleteCategory. The conversion to Short happens outside the Try, so a count above 32767
    ''' would throw to the caller instead of being caught here.
    ''' </summary>
    Public Function IsCategory_Exist_In_Item(ByVal iCategoryCode As String) As Short
        Dim iValue As Integer
        Try
            cmdText = "select count(*) from Item where CategoryCode =" & CSQ(iCategoryCode)
            iValue = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            'Count unknown: treat the category as still used by items
            iValue = 1
        End Try
        Return CShort(iValue)
    End Function
    ''' <summary>
    ''' Deletes by code without checking Item rows first; that check is done separately through
    ''' IsCategory_Exist_In_Item. It returns the number of rows deleted, and a real deletion logs
    ''' with the flag in the fourth numeric position.
    ''' </summary>
    Public Function DeleteCategory(ByVal iCategoryCode As String) As Short
        Try
            cmdText = "DELETE FROM Category"
            cmdText = cmdText & " WHERE CategoryCode = " & CSQ(iCategoryCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                'Save log
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from product category!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CShort(recordAffect)
    End Function

    ''' <summary>
    ''' The result starts as "", so a failed query returns an empty name after the message box
    ''' rather than Nothing.
    ''' </summary>
    Public Function GetCategoryNameByCategory(ByVal iCategoryCode As String) As String
        Dim sCateName As String = ""
        Try
            cmdText = "SELECT CategoryName FROM Category"
            cmdText = cmdText & " WHERE CategoryCode = " & CSQ(iCategoryCode)
            sCateName = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read category data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return sCateName
    End Function

    ''' <summary>
    ''' Like GetCategoryNameByCategory, but the row must match the class as well, so a code filed
    ''' under a different class gives no name.
    ''' </summary>
    Public Function GetCategoryNameByClassByCategory(ByVal iClassCode As String, ByVal iCategoryCode As String) As String
        Dim sCateName As String = ""
        Try
            cmdText = "SELECT CategoryName FROM Category"
            cmdText = cmdText & " WHERE ClassCode = " & CSQ(iClassCode)
            cmdText = cmdText & " AND CategoryCode = " & CSQ(iCategoryCode)
            sCateName = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read category data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return sCateName
    End Function

    ''' <summary>
    ''' Builds a fresh DataSet with a table named "Category" ordered by code. On any failure it
    ''' returns Nothing, so callers must test for Nothing before reading Tables.
    ''' </summary>
    Public Function GetCategoryAll() As DataSet
        Dim dsReturn As DataSet
        Try
            cmdText = "SELECT CategoryCode, CategoryName, ClassCode"
            cmdText = cmdText & " FROM Category"
            cmdText = cmdText & " ORDER By CategoryCode"
            dsReturn = New DataSet
            Call Fill_DataSet(dsReturn, "Category")
        Catch ex As Exception
            MessageBox.Show("Could not read category data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dsReturn = Nothing
        End Try
        Return dsReturn
    End Function

    ''' <summary>
    ''' Filters on the key column, so the table normally holds zero or one row. On failure it
    ''' returns Nothing, like GetCategoryAll.
    ''' </summary>
    Public Function GetCategory(ByVal iCategoryCode As String) As DataSet
        Dim dsReturn As DataSet
        Try
            cmdText = "SELECT CategoryCode, CategoryName, ClassCode"
            cmdText = cmdText & " FROM Category"
            cmdText = cmdText & " WHERE CategoryCode = " & CSQ(iCategoryCode)
            dsReturn = New DataSet
            Call Fill_DataSet(dsReturn, "Category")
        Catch ex As Exception
            MessageBox.Show("Could not read category data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dsReturn = Nothing
        End Try
        Return dsReturn
    End Function

    ''' <summary>
    ''' Returns every category in one class, sorted by code, or Nothing on failure.
    ''' </summary>
    Public Function GetCategoryByClass(ByVal iClassCode As String) As DataSet
        Dim dsReturn As DataSet
        Try
            cmdText = " SELECT CategoryCode, CategoryName, ClassCode"
            cmdText = cmdText & " FROM Category"
            cmdText = cmdText & " WHERE ClassCode = " & CSQ(iClassCode)
            cmdText = cmdText & " ORDER By CategoryCode"
            dsReturn = New DataSet
            Call Fill_DataSet(dsReturn, "Category")
        Catch ex As Exception
            MessageBox.Show("Could not read category data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dsReturn = Nothing
        End Try
        Return dsReturn
    End Function

    ''' <summary>
    ''' Gives the class of a category, for example to find the old class before calling
    ''' ChangeClass_In_Item; the result is "" if the query throws.
    ''' </summary>
    Public Function GetClassCodeByCategory(ByVal iCategoryCode As String) As String
        Dim sClassCode As String = ""
        Try
            cmdText = "SELECT ClassCode FROM Category"
            cmdText = cmdText & " WHERE CategoryCode = " & CSQ(iCategoryCode)
            sClassCode = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read category data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return sClassCode
    End Function

    ''' <summary>
    ''' Lists the categories of a class that have at least one item with on-hand stock on the given
    ''' van. The nested subqueries go from van stock to item codes, then to category codes. The
    ''' caller owns dsData, which is filled under the table name "Category" and returned as the same
    ''' object, even after a caught error.
    ''' </summary>
    Friend Function Select_Category(ByRef dsData As DataSet, ByVal iVanNo As String, ByVal iClassCode As String) As DataSet
        Try
            cmdText = " SELECT CategoryCode,CategoryName,ClassCode FROM Category WHERE ClassCode = " & CSQ(iClassCode) & _
                " AND CategoryCode IN (SELECT DISTINCT CategoryCode FROM Item WHERE ItemCode IN (SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(iVanNo) & " AND OnhandQty > 0)) ORDER By CategoryCode"
            Call Fill_DataSet(dsData, "Category")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Same nested query as the three-argument overload, but the stock condition is chosen by
    ''' iStockDamage: DamageQty &gt; 0 when True, OnhandQty &gt; 0 when False. The van subquery is
    ''' left open so the condition can be appended inside it.
    ''' </summary>
    Friend Function Select_Category(ByRef dsData As DataSet, ByVal iVanNo As String, ByVal iClassCode As String, ByVal iStockDamage As Boolean) As DataSet
        Try
            cmdText = " SELECT CategoryCode,CategoryName,ClassCode FROM Category WHERE ClassCode = " & CSQ(iClassCode) & _
                " AND CategoryCode IN (SELECT DISTINCT CategoryCode FROM Item WHERE ItemCode IN (SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(iVanNo)
            If iStockDamage = True Then
                cmdText = cmdText & " AND DamageQty > 0"
            Else
                cmdText = cmdText & " AND OnhandQty > 0"
            End If
            ' Closes the two subqueries opened above, the van stock one and then the item one,
            ' before the ORDER BY; adding another condition means inserting it before this line.
            cmdText = cmdText & "))"
            cmdText = cmdText & " ORDER By CategoryCode"
            Call Fill_DataSet(dsData, "Category")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function


    ''' <summary>
    ''' Builds a combo list whose first row is a "Select Category" placeholder, with an optional
    ''' "Select All" row when HaveAllSelect is True, followed by the real categories of the class.
    ''' Callers can recognise the placeholder rows by the codes ' #0Select' and ' #1ALL'. UNION also
    ''' drops exact duplicate rows.
    ''' </summary>
    Friend Function Select_Category_Combo(ByRef dsData As DataSet, ByVal iClassCode As String, ByVal HaveAllSelect As Boolean) As DataSet
        Try
            cmdText = " SELECT ' #0Select' AS CategoryCode, '== Select Category==' AS CategoryName, ' #0Select' AS ClassCode"
            cmdText = cmdText & " UNION "
            If HaveAllSelect Then
                cmdText = cmdText & " SELECT ' #1ALL' AS CategoryCode,'== Select All ==' AS CategoryName, ' #1ALL' AS ClassCode"
                cmdText = cmdText & " UNION "
            End If
            cmdText = cmdText & " SELECT CategoryCode,CategoryName,ClassCode FROM Category"
            cmdText = cmdText & " WHERE ClassCode = " & CSQ(iClassCode)
            ' The placeholders use their code as ClassCode too, so this sort places ' #0Select'
            ' before ' #1ALL', since '0' sorts before '1'.
            cmdText = cmdText & " ORDER By ClassCode,CategoryCode"
            Call Fill_DataSet(dsData, "Category")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Same placeholder row, but over every category of every class with no "Select All" row;
    ''' sorting by class first groups the categories under each class.
    ''' </summary>
    Friend Function Select_Category_Combo(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT ' #0Select' AS CategoryCode, '== Select Category==' AS CategoryName, ' #0Select' AS ClassCode UNION SELECT CategoryCode,CategoryName,ClassCode FROM Category ORDER By ClassCode,CategoryCode"
            Call Fill_DataSet(dsData, "Category")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Despite the name, this overload adds no placeholder rows; it is the plain class filter that
    ''' GetCategoryByClass also runs, filling the caller's DataSet instead of a new one.
    ''' </summary>
    Friend Function Select_Category_Combo(ByRef dsData As DataSet, ByVal iClassCode As String) As DataSet
        Try
            cmdText = " SELECT CategoryCode,CategoryName,ClassCode FROM Category WHERE ClassCode = " & CSQ(iClassCode) & _
                " ORDER By CategoryCode"
            Call Fill_DataSet(dsData, "Category")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Reads the class filter from Lp_ClassCode, which is not a parameter. When it is empty, the
    ''' filter becomes a single quoted empty code. Otherwise the value is put into the IN list as it
    ''' stands, so it must already be a ready SQL list such as 'A','B'. On an exception the function
    ''' falls off its end and returns Nothing.
    ''' </summary>
    Public Function Select_LookUpCategory() As DataTable
        Dim dtLookup As DataTable
        Dim sFieldList As String = ""
        Try
            cmdText = " SELECT CategoryCode, CategoryName"
            cmdText = cmdText & " FROM Category"
            If Lp_ClassCode = "" Then
                cmdText = cmdText & "   WHERE ClassCode  IN ( SELECT DISTINCT ClassCode FROM Category WHERE ClassCode IN  (" & CSQ(Lp_ClassCode) & "))"
            Else
                cmdText = cmdText & "   WHERE ClassCode  IN ( SELECT DISTINCT ClassCode FROM Category WHERE ClassCode IN  (" & Lp_ClassCode & "))"
            End If

            cmdText = cmdText & " ORDER BY CategoryCode"
            dtLookup = New DataTable("Category")
            ' Unlike the DataSet methods, this fills a standalone DataTable named "Category",
            ' which is returned only when the fill succeeds.
            Call Fill_DataTable(dtLookup, "Category")
            Return dtLookup
        Catch ex As Exception
            MessageBox.Show("Could not read category data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Runs the same query as the two-argument Select_Category_Combo, but reports success as a
    ''' Boolean, with the rows coming back through the ByRef dsData.
    ''' </summary>
    Friend Function Select_Category_RPT(ByRef dsData As DataSet, ByVal iClassCode As String) As Boolean
        Try
            cmdText = " SELECT CategoryCode,CategoryName,ClassCode FROM Category WHERE ClassCode = " & CSQ(iClassCode) & _
                " ORDER By CategoryCode"
            Call Fill_DataSet(dsData, "Category")
            Select_Category_RPT = True
        Catch ex As Exception
            Select_Category_RPT = False
            MessageBox.Show(ex.Message, "Select_Category_RPT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Narrows Select_Category further to categories whose items belong to a product group linked
    ''' to the salesman in Sales, and that also have stock on the van. Damaged or on-hand stock is
    ''' chosen by xStockDamage. True means the query ran, not that any rows were found.
    ''' </summary>
    Friend Function Select_Category_By_SalesmanProduct(ByRef dsData As DataSet, ByVal xSalesNo As String, ByVal xVanNo As String, ByVal xClassCode As String, ByVal xStockDamage As Boolean) As Boolean
        Try
            cmdText = " SELECT CategoryCode,CategoryName,ClassCode FROM Category WHERE ClassCode = " & CSQ(xClassCode) & _
                " AND CategoryCode IN (SELECT DISTINCT CategoryCode FROM Item INNER JOIN ProductGroupDetail PD ON Item.ItemCode = PD.ItemCode" & _
                " INNER JOIN ProductGroup PH ON PD.GroupCode = PH.GroupCode AND PH.GroupCode IN (SELECT GroupCode FROM Sales WHERE SalesNo = " & CSQ(xSalesNo) & ") WHERE Item.ItemCode IN(SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(xVanNo)
            If xStockDamage = True Then
                cmdText = cmdText & " AND DamageQty > 0"
            Else
                cmdText = cmdText & " AND OnhandQty > 0"
            End If
            ' The group subquery closes itself, so the two parentheses here close the van stock
            ' subquery and then the category subquery.
            cmdText = cmdText & ")) ORDER By CategoryCode"
            Call Fill_DataSet(dsData, "Category")
            Select_Category_By_SalesmanProduct = True
        Catch ex As Exception
            Select_Category_By_SalesmanProduct = False
            MessageBox.Show(ex.Message, "Select_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
End Class
