' Reads and writes the Item table and the closely tied Barcode, UnitOfItem, StockOnVan, Sales and
' GroupPriceList tables for the product screens, the import path and the export path. Most methods
' follow one shape: build SQL into the inherited cmdText, run it through an inherited Execute_ or
' Fill_ helper, then turn the result into a count, flag, scalar, DataSet, DataTable or
' ProductType. Interactive methods mostly report errors in a MessageBox and log successful writes
' through LANRERO.Save_Log, while the _Import methods report through ERR and never log.
' AddProduct, EditProduct and Approved_Product set Exported back to 0, so Select_Product_Export
' with xModifiedOnly lists the item again until Export_Product marks it. Because cmdText and
' recordAffect are instance fields, one Product object should run one statement at a time.
Option Compare Text
Option Strict Off
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Text.RegularExpressions
''' <summary>
''' Inherits cmdText, recordAffect, Odbc_Dr, _ERR_MSG and the Execute_ and Fill_ helpers from
''' Database; each query method assigns cmdText and then calls a helper with no arguments, so the
''' helper runs whatever text was assigned last.
''' </summary>
Public Class Product
    Inherits Database

    ''' <summary>
    ''' Flat copy of one Item row: GetProduct and Get_Product_by_Salesman_Product fill it, and
    ''' AddProduct, EditProduct and the _Import methods turn its fields back into SQL. As a
    ''' Structure it is copied on each ByVal pass and on return, so a callee's changes never reach
    ''' the caller's variable.
    ''' </summary>
    Structure ProductType
        ''' <summary>
        ''' True only when a read method found the row; the write methods ignore it.
        ''' </summary>
        Dim IsRecord As Boolean
        Dim ItemCode As String
        Dim ItemDesc As String
        Dim Cost As Double
        Dim Price As Double
        Dim PackSize As Short
        Dim ClassCode As String
        Dim CategoryCode As String
        ''' <summary>
        ''' Char columns are read with Convert.ToString, and Option Strict Off narrows the string to
        ''' its first character; the not-found branches store the character '0' here.
        ''' </summary>
        Dim IsCancel As Char
        Dim VatStatus As Char
        Dim UnitName As String
        Dim Weight As Double
        Dim TaxCode As String
        Dim Factor1 As Single
        Dim Factor2 As Single
        Dim Factor3 As Single
        Dim Factor4 As Single
        Dim Factor5 As Single
        Dim Factor6 As Single
        Dim Factor7 As Single
        Dim Factor8 As Single
        Dim Factor9 As Single
        Dim Factor10 As Single
        Dim Mix As Short
        Dim IsCase As Short
        Dim NoDisc As Short
        Friend CompanyID As String
        ''' <summary>
        ''' Written only by EditProduct and the two _Import methods; AddProduct always inserts 0,
        ''' and GetProduct never reads it back.
        ''' </summary>
        Friend Approved As Short
        ''' <summary>
        ''' Stored by AddProduct and EditProduct; the _Import methods leave the column out, and
        ''' GetProduct does not read it.
        ''' </summary>
        Friend SuperSKU As String

    End Structure

    ''' <summary>
    ''' Holds the last error text from the import-path methods, which report here instead of showing
    ''' a MessageBox. Nothing in this class clears it, so it keeps an older message until a caller
    ''' resets it through ERR.
    ''' </summary>
    Private _ERR As String

    ''' <summary>
    ''' Exposes _ERR to the rest of the assembly; it is both readable and writable.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal value As String)
            _ERR = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts a new Item row and returns the rows affected: 1 on success, 0 on any failure.
    ''' Approved, Exported and ExportedDate are fixed at 0, 0 and NULL whatever the record holds, so
    ''' the item starts unapproved and shows up in the modified-only export list. String fields pass
    ''' through CSQ, and numeric fields are concatenated as their text form.
    ''' </summary>
    Public Function AddProduct(ByVal record As ProductType) As Short
        Try


            ' The column list and the VALUES list each have 29 entries in the same order. Adding a
            ' column to one list without the other shifts every later value into the wrong column
            ' or makes the insert fail.
            cmdText = " INSERT INTO Item(ItemCode, ItemDesc, Cost, Price, PackSize, ClassCode, CategoryCode, IsCancel, VatStatus, UnitName" & _
            " , Weight, TaxCode, Factor1, Factor2, Factor3, Factor4, Factor5, Factor6, Factor7, Factor8, Factor9, Factor10, Mix, IsCase, NoDisc" & _
            " ,Approved ,SuperSKU ,Exported,ExportedDate )" & _
            "VALUES( " & _
            CSQ(record.ItemCode) & "," _
            & CSQ(record.ItemDesc) & "," _
            & record.Cost & "," _
            & record.Price & "," _
            & record.PackSize & "," _
            & CSQ(record.ClassCode) & "," _
            & CSQ(record.CategoryCode) & "," _
            & CSQ(record.IsCancel) & "," _
            & CSQ(record.VatStatus) & "," _
            & CSQ(record.UnitName) & "," _
            & record.Weight & "," _
            & CSQ(record.TaxCode) & "," _
            & record.Factor1 & "," _
            & record.Factor2 & "," _
            & record.Factor3 & "," _
            & record.Factor4 & "," _
            & record.Factor5 & "," _
            & record.Factor6 & "," _
            & record.Factor7 & "," _
            & record.Factor8 & "," _
            & record.Factor9 & "," _
            & record.Factor10 & "," _
            & record.Mix & "," _
            & record.IsCase & "," _
            & record.NoDisc & "," _
            & 0 & "," _
            & CSQ(record.SuperSKU) & "," _
            & 0 _
            & ",NULL" _
            & ")"

            ' Logging happens only after at least one row was written, so a failed insert leaves
            ' no log entry; the SQL text itself is what gets logged.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                ' In this file, inserts pass 1 in the second of the five trailing flags, updates
                ' in the third and deletes in the fourth.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            ' Reset so the caller sees 0 rather than a count left over from an earlier statement
            ' on this object.
            recordAffect = 0
            MessageBox.Show(ex.Message, "AddProduct", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Overwrites every stored column of the Item row whose ItemCode matches the record and returns
    ''' the rows affected, 0 when nothing matches or on error. ItemCode cannot be changed this way
    ''' because it appears only in the WHERE clause. Exported and ExportedDate are reset so the
    ''' edited item is exported again.
    ''' </summary>
    Public Function EditProduct(ByVal record As ProductType) As Short
        Try
            ' Unlike AddProduct, Approved is taken from the record here, so a record carrying
            ' Approved = 0 sets an approved item back to 0.
            cmdText = " UPDATE Item SET " & _
            "ItemDesc = " & CSQ(record.ItemDesc) & ", " & _
            "Cost = " & record.Cost & ", " & _
            "Price = " & record.Price & ", " & _
            "PackSize = " & record.PackSize & ", " & _
            "ClassCode = " & CSQ(record.ClassCode) & ", " & _
            "CategoryCode = " & CSQ(record.CategoryCode) & ", " & _
            "IsCancel = " & CSQ(record.IsCancel) & ", " & _
            "VatStatus = " & CSQ(record.VatStatus) & ", " & _
            "UnitName = " & CSQ(record.UnitName) & ", " & _
            "Weight = " & record.Weight & ", " & _
            "TaxCode = " & CSQ(record.TaxCode) & ", " & _
            "Factor1 = " & record.Factor1 & ", " & _
            "Factor2 = " & record.Factor2 & ", " & _
            "Factor3 = " & record.Factor3 & ", " & _
            "Factor4 = " & record.Factor4 & ", " & _
            "Factor5 = " & record.Factor5 & ", " & _
            "Factor6 = " & record.Factor6 & ", " & _
            "Factor7 = " & record.Factor7 & ", " & _
            "Factor8 = " & record.Factor8 & ", " & _
            "Factor9 = " & record.Factor9 & ", " & _
            "Factor10 = " & record.Factor10 & ", " & _
            "Mix = " & record.Mix & ", " & _
            "IsCase = " & record.IsCase & ", " & _
            "NoDisc = " & record.NoDisc & ", " & _
            "Approved = " & record.Approved & ", " & _
            "SuperSKU = " & CSQ(record.SuperSKU) & ", " & _
            "Exported = " & 0 & ", " & _
            "ExportedDate = " & "NULL" & _
            " WHERE ItemCode = " & CSQ(record.ItemCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                ' Logged with the update flag; no log entry is written when the WHERE clause
                ' matched no row.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            recordAffect = 0
            MessageBox.Show(ex.Message, "EditProduct", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function


    ''' <summary>
    ''' Insert used by the import path: 26 columns, with Approved taken from the record and
    ''' SuperSKU, Exported and ExportedDate left out of the statement. It returns True when a row
    ''' was written. Failures go to _ERR, prefixed with the item code, instead of a MessageBox, and
    ''' no log entry is made.
    ''' </summary>
    Public Function AddProduct_Import(ByVal record As ProductType) As Boolean
        Try

            cmdText = "INSERT INTO Item(ItemCode, ItemDesc, Cost, Price, PackSize, ClassCode, CategoryCode, IsCancel, VatStatus, UnitName"
            cmdText += ", Weight, TaxCode, Factor1, Factor2, Factor3, Factor4, Factor5, Factor6, Factor7, Factor8, Factor9, Factor10, Mix, IsCase, NoDisc"
            cmdText += ",Approved)"
            cmdText += " VALUES("
            cmdText += CSQ(record.ItemCode)
            cmdText += ", " & CSQ(record.ItemDesc)
            cmdText += ", " & record.Cost
            cmdText += ", " & record.Price
            cmdText += ", " & record.PackSize
            cmdText += ", " & CSQ(record.ClassCode)
            cmdText += ", " & CSQ(record.CategoryCode)
            cmdText += ", " & CSQ(record.IsCancel)
            cmdText += ", " & CSQ(record.VatStatus)
            cmdText += ", " & CSQ(record.UnitName)
            cmdText += ", " & record.Weight
            cmdText += ", " & CSQ(record.TaxCode)
            cmdText += ", " & record.Factor1
            cmdText += ", " & record.Factor2
            cmdText += ", " & record.Factor3
            cmdText += ", " & record.Factor4
            cmdText += ", " & record.Factor5
            cmdText += ", " & record.Factor6
            cmdText += ", " & record.Factor7
            cmdText += ", " & record.Factor8
            cmdText += ", " & record.Factor9
            cmdText += ", " & record.Factor10
            cmdText += ", " & record.Mix
            cmdText += ", " & record.IsCase
            cmdText += ", " & record.NoDisc
            cmdText += ", " & record.Approved
            cmdText += ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                ' Assigning to the function name sets the return value without leaving the method;
                ' control then falls through to End Function, which returns False. In this case
                ' _ERR takes the inherited _ERR_MSG text.
                AddProduct_Import = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            ' The item code prefix tells a batch caller which row failed, for example "A100 : "
            ' followed by the exception message.
            _ERR = record.ItemCode & " : " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Import counterpart of EditProduct: it updates the same columns plus Approved but leaves
    ''' SuperSKU, Exported and ExportedDate alone and writes no log. False means either no row had
    ''' that ItemCode or the statement failed; only the failure case sets _ERR.
    ''' </summary>
    Public Function EditProduct_Import(ByVal record As ProductType) As Boolean
        Try
            cmdText = " UPDATE Item SET"
            cmdText += " ItemDesc = " & CSQ(record.ItemDesc)
            cmdText += ", Cost = " & record.Cost
            cmdText += ", Price = " & record.Price
            cmdText += ", PackSize = " & record.PackSize
            cmdText += ", ClassCode = " & CSQ(record.ClassCode)
            cmdText += ", CategoryCode = " & CSQ(record.CategoryCode)
            cmdText += ", IsCancel = " & CSQ(record.IsCancel)
            cmdText += ", VatStatus = " & CSQ(record.VatStatus)
            cmdText += ", UnitName = " & CSQ(record.UnitName)
            cmdText += ", Weight = " & record.Weight
            cmdText += ", TaxCode = " & CSQ(record.TaxCode)
            cmdText += ", Factor1 = " & record.Factor1
            cmdText += ", Factor2 = " & record.Factor2
            cmdText += ", Factor3 = " & record.Factor3
            cmdText += ", Factor4 = " & record.Factor4
            cmdText += ", Factor5 = " & record.Factor5
            cmdText += ", Factor6 = " & record.Factor6
            cmdText += ", Factor7 = " & record.Factor7
            cmdText += ", Factor8 = " & record.Factor8
            cmdText += ", Factor9 = " & record.Factor9
            cmdText += ", Factor10 = " & record.Factor10
            cmdText += ", Mix = " & record.Mix
            cmdText += ", IsCase = " & record.IsCase
            cmdText += ", NoDisc = " & record.NoDisc
            cmdText += ", Approved = " & record.Approved
            cmdText += " WHERE ItemCode = " & CSQ(record.ItemCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _ERR = record.ItemCode & " : " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the Item row and returns True in every case, including when nothing matched or the
    ''' statement threw. The exception message still lands in _ERR, so a caller must read ERR to
    ''' notice a failure.
    ''' </summary>
    Public Function DeleteProduct_Import(ByVal iItemCode As String) As Boolean
        Try
            cmdText = "DELETE FROM Item"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)

            recordAffect = Execute_NonQuery()
            Return True    ' เพราะ Item อาจจะไม่มี Barcode
        Catch ex As Exception
            _ERR = ex.Message
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Changes only ItemDesc for the matching ItemCode. It returns False when no row matched or on
    ''' error, and only the error case writes _ERR.
    ''' </summary>
    Friend Function Update_ItemDesc_Import(ByVal rItem As ProductType) As Boolean
        Try
            cmdText = " UPDATE Item SET ItemDesc = " & CSQ(rItem.ItemDesc) & " WHERE ItemCode = " & CSQ(rItem.ItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with this ItemCode in a table chosen by name. It returns 0 when the name fails
    ''' the pattern check or the query throws. The Integer count is narrowed to the Short return
    ''' type on return.
    ''' </summary>
    Public Function IsItem_Exist_In_OtherTable(ByVal iItemCode As String, ByVal tblName As String) As Short
        ' This local hides the inherited recordAffect, so the count never touches the shared
        ' field.
        Dim recordAffect As Integer
        Try
            ' The table name is spliced into the SQL as-is, so it must look like an identifier: a
            ' letter or underscore first, then letters, digits, underscores or dots. For example,
            ' "dbo.Barcode" passes, while "Barcode x" or an empty string fails and no query runs.
            If tblName IsNot Nothing AndAlso Regex.IsMatch(tblName, "^[A-Za-z_][A-Za-z0-9_.]*$") Then
                Dim tmpSQL As String = "select count(*) from " & tblName & " where ItemCode =" & CSQ(iItemCode)
                cmdText = tmpSQL

                recordAffect = Execute_Scalar_Integer()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Counts PromItem rows whose PromCode equals the given code and whose PromType is DCI or FRI;
    ''' the item code is matched against PromCode, not against an ItemCode column. Errors show a
    ''' MessageBox and return 0.
    ''' </summary>
    Public Function IsItem_Exist_In_PromItem(ByVal iItemCode As String) As Short
        Dim recordAffect As Integer
        Try
            Dim tmpSQL As String = "select count(*) from PromItem where PromType IN ('DCI','FRI') and PromCode =" & CSQ(iItemCode)
            cmdText = tmpSQL

            recordAffect = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Returns how many PromGroupItem rows reference the item, or 0 after an error message.
    ''' </summary>
    Public Function IsItem_Exist_In_PromGroupItem(ByVal iItemCode As String) As Short
        Dim recordAffect As Integer
        Try
            Dim tmpSQL As String = "select count(*) from PromGroupItem where ItemCode =" & CSQ(iItemCode)
            cmdText = tmpSQL

            recordAffect = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Returns how many UnitOfItem rows the item has, or 0 after an error message.
    ''' </summary>
    Public Function IsItem_Exist_In_UnitOfItem(ByVal iItemCode As String) As Short
        Dim recordAffect As Integer
        Try
            Dim tmpSQL As String = "select count(*) from UnitOfItem where ItemCode =" & CSQ(iItemCode)
            cmdText = tmpSQL

            recordAffect = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Deletes only the Item row; the item's Barcode and UnitOfItem rows are handled by
    ''' DeleteBarcodeItemCode and DeleteUnitOfItemByItemCode. It returns the rows affected and logs
    ''' with the delete flag when at least one row went.
    ''' </summary>
    Public Function DeleteProductByItemCode(ByVal iItemCode As String) As Short

        Try
            cmdText = "DELETE FROM Item"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from product!" & vbCrLf & ex.Message, "DeleteProductByItemCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Removes every Barcode row of the item, returns how many went and logs with the delete flag.
    ''' DeleteBarcodeByItemCode runs the same statement and differs only in its error text.
    ''' </summary>
    Public Function DeleteBarcodeItemCode(ByVal iItemCode As String) As Short

        Try
            cmdText = "DELETE FROM Barcode"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from product!" & vbCrLf & ex.Message, "DeleteProductByItemCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Removes every UnitOfItem row of the item, returns the count deleted and logs with the delete
    ''' flag when any row went.
    ''' </summary>
    Public Function DeleteUnitOfItemByItemCode(ByVal iItemCode As String) As Short

        Try
            cmdText = "DELETE FROM UnitOfItem"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from product!" & vbCrLf & ex.Message, "DeleteProductByItemCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Lists all items with their class and category names in a new DataSet table named Product,
    ''' ordered by ItemCode. The inner joins drop any item whose ClassCode has no Class row, or
    ''' whose CategoryCode and ClassCode pair has no Category row. On error the empty DataSet is
    ''' still returned.
    ''' </summary>
    Public Function GetProductAll() As DataSet
        Dim dsData As New DataSet

        Try
            cmdText = " SELECT Item.ItemCode,Item.ItemDesc"
            cmdText += " ,Class.ClassName,Category.CategoryName"
            cmdText += " ,Item.ClassCode,Item.CategoryCode"
            cmdText += " ,Item.PackSize,Item.Cost,Item.Price,Item.Factor10,Item.IsCase,Item.NoDisc,Item.IsCancel"
            cmdText += " FROM Item"
            cmdText += " INNER JOIN Category ON Item.CategoryCode = Category.CategoryCode"
            ' Category is matched on CategoryCode and ClassCode together, so the same category
            ' code under another class adds no extra row.
            cmdText += " AND Item.ClassCode = Category.ClassCode"
            cmdText += " INNER JOIN Class ON Item.ClassCode = Class.ClassCode"
            cmdText += " ORDER BY ItemCode"

            Call Fill_DataSet(dsData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductAll", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function

    ''' <summary>
    ''' Returns approved, non-cancelled items of one class; when a SalesNo is given, only items in
    ''' that salesman's product group are kept. Passing Nothing for iSalesNo throws on .Length
    ''' inside the Try, so the error box shows and an empty DataSet comes back.
    ''' </summary>
    Public Function GetProductByClass(ByVal iClassCode As String, Optional ByVal iSalesNo As String = "") As DataSet
        Dim dsData As New DataSet

        Try
            cmdText = "SELECT ItemCode, ItemDesc, Cost, Price, PackSize, ClassCode, CategoryCode, IsCancel, VatStatus, UnitName"
            cmdText += ", Weight, TaxCode, Factor1, Factor2, Factor3, Factor4, Factor5, Factor6, Factor7, Factor8, Factor9, Factor10, Mix, IsCase, NoDisc"
            cmdText += " FROM Item"
            cmdText += " WHERE ClassCode = " & CSQ(iClassCode)
            cmdText += " AND Approved = 1"
            cmdText += " AND IsCancel = 0"
            ' The group filter looks up the salesman's GroupCode in Sales and keeps the ItemCodes
            ' listed for it in ProductGroupDetail. The '=' needs that inner query to give at most
            ' one GroupCode, and a SalesNo missing from Sales yields no items.
            If iSalesNo.Length > 0 Then
                cmdText += " AND ItemCode "
                cmdText += " IN (SELECT DISTINCT ItemCode FROM ProductGroupDetail " & _
                " WHERE GroupCode = (SELECT GroupCode FROM Sales WHERE SalesNo = " & CSQ(iSalesNo) & "))"
            End If
            cmdText += " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function

    ''' <summary>
    ''' Same as GetProductByClass but filtered on CategoryCode, with the same approval, cancel and
    ''' optional salesman group conditions.
    ''' </summary>
    Public Function GetProductByCategory(ByVal iCategoryCode As String, Optional ByVal iSalesNo As String = "") As DataSet
        Dim dsData As New DataSet
        Try
            cmdText = " SELECT ItemCode, ItemDesc, Cost, Price, PackSize, ClassCode, CategoryCode, IsCancel, VatStatus, UnitName"
            cmdText += ", Weight, TaxCode, Factor1, Factor2, Factor3, Factor4, Factor5, Factor6, Factor7, Factor8, Factor9, Factor10, Mix, IsCase, NoDisc"
            cmdText += " FROM Item"
            cmdText += " WHERE CategoryCode = " & CSQ(iCategoryCode)
            cmdText += " AND Approved = 1"
            cmdText += " AND IsCancel = 0"
            If iSalesNo.Length > 0 Then
                cmdText += " AND ItemCode "
                cmdText += " IN (SELECT DISTINCT ItemCode FROM ProductGroupDetail " & _
                " WHERE GroupCode = (SELECT GroupCode FROM Sales WHERE SalesNo = " & CSQ(iSalesNo) & "))"
            End If

            cmdText += " ORDER BY ItemCode"

            Call Fill_DataSet(dsData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductByCategory", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function

    ''' <summary>
    ''' Reads one item's editable columns, SuperSKU included, into a DataSet table named Product; an
    ''' unknown code gives no rows.
    ''' </summary>
    Public Function GetProductByItemCode(ByVal iItemCode As String) As DataSet
        Dim dsData As New DataSet

        Try
            cmdText = " SELECT ItemCode, ItemDesc, Cost, Price, PackSize, ClassCode, CategoryCode " & _
            ", IsCancel, VatStatus, UnitName, Weight, TaxCode " & _
            ", Factor1, Factor2, Factor3, Factor4, Factor5, Factor6, Factor7, Factor8, Factor9, Factor10" & _
            " , Mix, IsCase, NoDisc , SuperSKU" & _
            " FROM Item" & _
            " WHERE ItemCode = " & CSQ(iItemCode)

            Call Fill_DataSet(dsData, "Product")

        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductByItemCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function

    ''' <summary>
    ''' One-item form of GetProductAll with the same inner joins, so an item whose class or category
    ''' rows are missing returns nothing even though its Item row exists.
    ''' </summary>
    Public Function GetProductByItemCode_View(ByVal iItemCode As String) As DataSet
        Dim dsData As New DataSet

        Try
            cmdText = " SELECT Item.ItemCode,Item.ItemDesc"
            cmdText += " ,Class.ClassName,Category.CategoryName"
            cmdText += " ,Item.ClassCode,Item.CategoryCode"
            cmdText += " ,Item.PackSize,Item.Cost,Item.Price,Item.Factor10,Item.IsCase,Item.NoDisc,Item.IsCancel"
            cmdText += " FROM Item"
            cmdText += " INNER JOIN Category ON Item.CategoryCode = Category.CategoryCode"
            cmdText += " AND Item.ClassCode = Category.ClassCode"
            cmdText += " INNER JOIN Class ON Item.ClassCode = Class.ClassCode"
            cmdText += " WHERE Item.ItemCode = " & CSQ(iItemCode)
            cmdText += " ORDER BY ItemCode"

            Call Fill_DataSet(dsData, "Product")

        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductByItemCode_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function

    ''' <summary>
    ''' Returns the item's description as the string scalar helper yields it, or an empty string
    ''' when the query throws.
    ''' </summary>
    Public Function GetProductName(ByVal iItemCode As String) As String
        Dim sName As String = ""

        Try
            cmdText = "SELECT ItemDesc FROM Item"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)
            sName = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductName", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return sName
    End Function

    ''' <summary>
    ''' Loads one Item row into a ProductType through a data reader. Only the ODBC connection type
    ''' is handled: for any other LANRERO.Use_Connection_Type the reader is opened but never read,
    ''' and the record comes back with IsRecord False and ItemCode unset.
    ''' </summary>
    Public Function GetProduct(ByVal iItemCode As String) As ProductType
        Dim record As ProductType

        Try
            cmdText = " SELECT ItemCode, ItemDesc, Cost, Price, PackSize, ClassCode, CategoryCode, IsCancel, VatStatus, UnitName"
            cmdText += ", Weight, TaxCode, Factor1, Factor2, Factor3, Factor4, Factor5, Factor6, Factor7, Factor8, Factor9, Factor10, Mix, IsCase, NoDisc"
            cmdText += " FROM Item"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)

            Execute_Reader()
            Dim uct_Use_Connection As String = LANRERO.Use_Connection_Type

            ' Option Compare Text already makes Select Case ignore case here; only the value ODBC,
            ' in any letter case, leads to a read.
            Select Case uct_Use_Connection.ToUpper
                Case "ODBC"
                    ' A NULL in a numeric column makes Convert throw. The catch then shows a
                    ' message, and the partly filled record is returned with IsRecord already
                    ' True.
                    If Odbc_Dr.Read Then
                        record.IsRecord = True
                        record.ItemCode = Convert.ToString(Odbc_Dr.Item("ItemCode"))
                        record.ItemDesc = Convert.ToString(Odbc_Dr.Item("ItemDesc"))
                        record.Cost = Convert.ToDouble(Odbc_Dr.Item("Cost"))
                        record.Price = Convert.ToDouble(Odbc_Dr.Item("Price"))
                        ' PackSize is Short; Convert.ToInt32 gives an Integer that Option Strict
                        ' Off narrows, so a stored value above 32767 throws OverflowException and
                        ' lands in the catch.
                        record.PackSize = Convert.ToInt32(Odbc_Dr.Item("PackSize"))
                        record.ClassCode = Convert.ToString(Odbc_Dr.Item("ClassCode"))
                        record.CategoryCode = Convert.ToString(Odbc_Dr.Item("CategoryCode"))
                        record.IsCancel = Convert.ToString(Odbc_Dr.Item("IsCancel"))
                        record.VatStatus = Convert.ToString(Odbc_Dr.Item("VatStatus"))
                        record.UnitName = Convert.ToString(Odbc_Dr.Item("UnitName"))
                        record.Weight = Convert.ToDouble(Odbc_Dr.Item("Weight"))
                        record.TaxCode = Convert.ToString(Odbc_Dr.Item("TaxCode"))
                        record.Factor1 = Convert.ToDouble(Odbc_Dr.Item("Factor1"))
                        record.Factor2 = Convert.ToDouble(Odbc_Dr.Item("Factor2"))
                        record.Factor3 = Convert.ToDouble(Odbc_Dr.Item("Factor3"))
                        record.Factor4 = Convert.ToDouble(Odbc_Dr.Item("Factor4"))
                        record.Factor5 = Convert.ToDouble(Odbc_Dr.Item("Factor5"))
                        record.Factor6 = Convert.ToDouble(Odbc_Dr.Item("Factor6"))
                        record.Factor7 = Convert.ToDouble(Odbc_Dr.Item("Factor7"))
                        record.Factor8 = Convert.ToDouble(Odbc_Dr.Item("Factor8"))
                        record.Factor9 = Convert.ToDouble(Odbc_Dr.Item("Factor9"))
                        record.Factor10 = Convert.ToDouble(Odbc_Dr.Item("Factor10"))
                        record.Mix = Convert.ToInt16(Odbc_Dr.Item("Mix"))
                        record.IsCase = Convert.ToInt16(Odbc_Dr.Item("IsCase"))
                        record.NoDisc = Convert.ToInt16(Odbc_Dr.Item("NoDisc"))
                    Else
                        ' In the not-found record, ItemCode echoes the request and IsCancel holds
                        ' '0'; every other field keeps its default of Nothing or 0.
                        record.IsRecord = False
                        record.ItemCode = iItemCode
                        record.IsCancel = "0"
                    End If
                    ' Closes the reader on the normal path; the Finally covers the case where a
                    ' conversion above threw before this line.
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProduct", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The IsClosed check avoids a second Close after the normal path already closed the
            ' reader, and the Nothing check covers a reader that was never assigned.
            If Odbc_Dr IsNot Nothing AndAlso Not Odbc_Dr.IsClosed Then Odbc_Dr.Close()
        End Try

        Return record
    End Function

#Region "Group Product"

    ''' <summary>
    ''' Like GetProduct, but the row is returned only if the item also belongs to the salesman's
    ''' product group. An item outside the group comes back as the not-found record with IsRecord
    ''' False, just as an unknown code does. Errors are captioned GetProduct.
    ''' </summary>
    Public Function Get_Product_by_Salesman_Product(ByVal xItemCode As String, ByVal xSalesNo As String) As ProductType
        Dim record As ProductType

        Try
            cmdText = " SELECT ItemCode, ItemDesc, Cost, Price, PackSize, ClassCode, CategoryCode" & _
                      ", IsCancel, VatStatus, UnitName, Weight, TaxCode" & _
                      ", Factor1, Factor2, Factor3, Factor4, Factor5, Factor6, Factor7, Factor8, Factor9, Factor10" & _
                      ", Mix, IsCase, NoDisc" & _
                      " FROM Item" & _
                      " WHERE ItemCode = " & CSQ(xItemCode) & _
                      " AND ItemCode IN (SELECT DISTINCT ItemCode FROM ProductGroupDetail " & _
                      " WHERE GroupCode = (SELECT GroupCode FROM Sales WHERE SalesNo = " & CSQ(xSalesNo) & "))"
            Execute_Reader()
            Dim uct_Use_Connection As String = LANRERO.Use_Connection_Type

            Select Case uct_Use_Connection.ToUpper
                Case "ODBC"
                    If Odbc_Dr.Read Then
                        record.IsRecord = True
                        record.ItemCode = Convert.ToString(Odbc_Dr.Item("ItemCode"))
                        record.ItemDesc = Convert.ToString(Odbc_Dr.Item("ItemDesc"))
                        record.Cost = Convert.ToDouble(Odbc_Dr.Item("Cost"))
                        record.Price = Convert.ToDouble(Odbc_Dr.Item("Price"))
                        record.PackSize = Convert.ToInt32(Odbc_Dr.Item("PackSize"))
                        record.ClassCode = Convert.ToString(Odbc_Dr.Item("ClassCode"))
                        record.CategoryCode = Convert.ToString(Odbc_Dr.Item("CategoryCode"))
                        record.IsCancel = Convert.ToString(Odbc_Dr.Item("IsCancel"))
                        record.VatStatus = Convert.ToString(Odbc_Dr.Item("VatStatus"))
                        record.UnitName = Convert.ToString(Odbc_Dr.Item("UnitName"))
                        record.Weight = Convert.ToDouble(Odbc_Dr.Item("Weight"))
                        record.TaxCode = Convert.ToString(Odbc_Dr.Item("TaxCode"))
                        record.Factor1 = Convert.ToDouble(Odbc_Dr.Item("Factor1"))
                        record.Factor2 = Convert.ToDouble(Odbc_Dr.Item("Factor2"))
                        record.Factor3 = Convert.ToDouble(Odbc_Dr.Item("Factor3"))
                        record.Factor4 = Convert.ToDouble(Odbc_Dr.Item("Factor4"))
                        record.Factor5 = Convert.ToDouble(Odbc_Dr.Item("Factor5"))
                        record.Factor6 = Convert.ToDouble(Odbc_Dr.Item("Factor6"))
                        record.Factor7 = Convert.ToDouble(Odbc_Dr.Item("Factor7"))
                        record.Factor8 = Convert.ToDouble(Odbc_Dr.Item("Factor8"))
                        record.Factor9 = Convert.ToDouble(Odbc_Dr.Item("Factor9"))
                        record.Factor10 = Convert.ToDouble(Odbc_Dr.Item("Factor10"))
                        record.Mix = Convert.ToInt16(Odbc_Dr.Item("Mix"))
                        record.IsCase = Convert.ToInt16(Odbc_Dr.Item("IsCase"))
                        record.NoDisc = Convert.ToInt16(Odbc_Dr.Item("NoDisc"))
                    Else
                        record.IsRecord = False
                        record.ItemCode = xItemCode
                        record.IsCancel = "0"
                    End If
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProduct", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Odbc_Dr IsNot Nothing AndAlso Not Odbc_Dr.IsClosed Then Odbc_Dr.Close()
        End Try

        Return record
    End Function
#End Region

    ''' <summary>
    ''' Reads one numeric column, named by the caller, for the item. It returns 0.0 when the name
    ''' fails the check or the query throws.
    ''' </summary>
    Public Function GetProductFactor(ByVal iItemCode As String, ByVal iFactorField As String) As Double
        Dim nFactor As Double = 0.0

        Try
            ' The column name is spliced in unquoted, so it must be a plain identifier with no
            ' dots: "Factor3" passes, while "Factor 3" or "Item.Factor3" fails and no query runs.
            If iFactorField IsNot Nothing AndAlso Regex.IsMatch(iFactorField, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                cmdText = "SELECT " & iFactorField & " FROM Item" & _
                          " WHERE ItemCode = " & CSQ(iItemCode)

                nFactor = Execute_Scalar_Double()
            End If

        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductFactor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return nFactor
    End Function

    ''' <summary>
    ''' Returns the item's CategoryCode, or an empty string on error; GetCategoryCodeByItemCode runs
    ''' the same query.
    ''' </summary>
    Public Function GetCategoryCode(ByVal iItemCode As String) As String
        Dim sCodeValue As String = ""
        Try
            cmdText = "SELECT CategoryCode FROM Item"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)

            sCodeValue = Execute_Scalar_String()


        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetCategoryCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return sCodeValue
    End Function

    ''' <summary>
    ''' Returns the item's ClassCode; GetClassCodeByItemCode runs the same query and differs only in
    ''' its error caption.
    ''' </summary>
    Public Function GetClassCode(ByVal iItemCode As String) As String
        Dim sCodeValue As String = ""

        Try
            cmdText = "SELECT ClassCode FROM Item"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)

            sCodeValue = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetClassCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return sCodeValue
    End Function

    ''' <summary>
    ''' PackSize comes back through the Integer scalar helper and Option Strict Off narrows it to
    ''' Short; 0 means either a stored zero or an error.
    ''' </summary>
    Public Function GetPackSize(ByVal iItemCode As String) As Short
        Dim nSize As Short = 0

        Try
            cmdText = "SELECT PackSize FROM Item"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)


            nSize = Execute_Scalar_Integer()


        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetPackSize", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return nSize
    End Function

    Public Function GetClassCodeByItemCode(ByVal iItemCode As String) As String
        Dim sCodeValue As String = ""

        Try
            cmdText = "SELECT ClassCode FROM Item"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)

            sCodeValue = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetClassCodeByItemCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return sCodeValue
    End Function

    Public Function GetCategoryCodeByItemCode(ByVal iItemCode As String) As String
        Dim sCodeValue As String = ""

        Try
            cmdText = " SELECT CategoryCode FROM Item"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)

            sCodeValue = Execute_Scalar_String()


        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetCategoryCodeByItemCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return sCodeValue
    End Function

    ''' <summary>
    ''' Returns one ItemBarcode for the item. With several Barcode rows and no ORDER BY, the query
    ''' does not fix which one comes back.
    ''' </summary>
    Public Function GetBarcodeByItemCode(ByVal iItemCode As String) As String
        Dim sCodeValue As String = ""

        Try
            cmdText = "SELECT ItemBarcode FROM Barcode"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)

            sCodeValue = Execute_Scalar_String()


        Catch ex As Exception
            MessageBox.Show("Could not read barcode data!" & vbCrLf & ex.Message, "GetBarcodeByItemCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return sCodeValue
    End Function

    ''' <summary>
    ''' Lookup list of SuperSKU, ItemCode and ItemDesc for all items; with xSuperSKU, only items
    ''' whose SuperSKU equals their own ItemCode. Results go into a new DataTable named Product.
    ''' </summary>
    Public Function GetProductForLookup(ByVal xSuperSKU As Boolean) As DataTable
        Dim dtData As New DataTable("Product")

        Try
            If xSuperSKU Then
                cmdText = " SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE (SuperSKU = ItemCode) ORDER BY ItemCode"
            Else
                cmdText = "SELECT SuperSKU, ItemCode,ItemDesc FROM Item ORDER BY ItemCode"
            End If

            Call Fill_DataTable(dtData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductForLookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dtData
    End Function

    ''' <summary>
    ''' Class-filtered lookup. Here the xSuperSKU filter also keeps items whose SuperSKU is NULL or
    ''' empty, unlike the unfiltered and category versions, which keep only self-referencing items.
    ''' </summary>
    Public Function GetProductForLookup_Class(ByVal iClassCode As String, ByVal xSuperSKU As Boolean) As DataTable
        Dim dtData As New DataTable("Product")

        Try
            If xSuperSKU Then
                cmdText = " SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE (SuperSKU = ItemCode OR SuperSKU IS NULL OR SuperSKU = '') AND ClassCode = " & CSQ(iClassCode) & " ORDER BY ItemCode"
            Else
                cmdText = "SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE ClassCode = " & CSQ(iClassCode) & " ORDER BY ItemCode"
            End If

            Call Fill_DataTable(dtData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductForLookup_Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dtData
    End Function

    ''' <summary>
    ''' Category-filtered lookup; with xSuperSKU, only items whose SuperSKU equals their ItemCode
    ''' are kept.
    ''' </summary>
    Public Function GetProductForLookup_Category(ByVal iCategoryCode As String, ByVal xSuperSKU As Boolean) As DataTable
        Dim dtData As New DataTable("Product")

        Try
            If xSuperSKU Then
                cmdText = " SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE (SuperSKU = ItemCode) AND CategoryCode = " & CSQ(iCategoryCode) & " ORDER BY ItemCode"
            Else
                cmdText = "SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE CategoryCode = " & CSQ(iCategoryCode) & " ORDER BY ItemCode"
            End If

            Call Fill_DataTable(dtData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductForLookup_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dtData
    End Function

    ''' <summary>
    ''' Overload by category alone that returns only ItemCode and ItemDesc, without the SuperSKU
    ''' column the other GetProductForLookup overloads include.
    ''' </summary>
    Public Function GetProductForLookup(ByVal iCategoryCode As String) As DataTable
        Dim dtData As New DataTable("Product")

        Try
            cmdText = "SELECT ItemCode,ItemDesc FROM Item WHERE CategoryCode = " & CSQ(iCategoryCode) & " ORDER BY ItemCode"

            Call Fill_DataTable(dtData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductForLookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dtData
    End Function

    ''' <summary>
    ''' Filters on class and category together; the xSuperSKU branch keeps only self-referencing
    ''' items.
    ''' </summary>
    Public Function GetProductForLookup(ByVal iClassCode As String, ByVal iCategoryCode As String, ByVal xSuperSKU As Boolean) As DataTable
        Dim dtData As New DataTable("Product")

        Try
            If xSuperSKU Then
                cmdText = " SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE (SuperSKU = ItemCode) AND ClassCode = " & CSQ(iClassCode) & " AND CategoryCode = " & CSQ(iCategoryCode) & " ORDER BY ItemCode"
            Else
                cmdText = "SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE ClassCode = " & CSQ(iClassCode) & " AND CategoryCode = " & CSQ(iCategoryCode) & " ORDER BY ItemCode"
            End If

            Call Fill_DataTable(dtData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductForLookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dtData
    End Function

    ''' <summary>
    ''' Items flagged IsCase = 1, optionally limited to self-referencing SuperSKU items.
    ''' </summary>
    Public Function GetProductIsCase(ByVal xSuperSKU As Boolean) As DataTable
        Dim dtData As New DataTable("Product")

        Try
            If xSuperSKU Then
                cmdText = " SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE (SuperSKU = ItemCode) AND IsCase = 1 ORDER BY ItemCode"
            Else
                cmdText = "SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE IsCase = 1 ORDER BY ItemCode"
            End If

            Call Fill_DataTable(dtData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductIsCase", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dtData
    End Function

    ''' <summary>
    ''' Code and description of every item in the fixed CategoryCode '999'.
    ''' </summary>
    Public Function GetProductBottle() As DataTable
        Dim dtData As New DataTable("Product")

        Try
            cmdText = "SELECT ItemCode,ItemDesc FROM Item WHERE CategoryCode = '999' ORDER BY ItemCode"

            Call Fill_DataTable(dtData, "Product")
        Catch ex As Exception
            MessageBox.Show("Could not read product data!" & vbCrLf & ex.Message, "GetProductBottle", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dtData
    End Function

    ''' <summary>
    ''' Adds one barcode for an item, returns the rows written and logs with the insert flag when
    ''' the insert succeeds; errors show a message instead.
    ''' </summary>
    Public Function AddBarcode(ByVal iBarcode As String, ByVal iItemCode As String) As Short

        Try
            cmdText = "INSERT INTO Barcode(ItemBarcode, ItemCode)"
            cmdText += " VALUES("
            cmdText += CSQ(iBarcode)
            cmdText += ", " & CSQ(iItemCode)
            cmdText += ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not add new record to barcode!" & vbCrLf & ex.Message, "AddBarcode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Checks UnitOfItem.Barcode, not the Barcode table, so a barcode stored only through
    ''' AddBarcode is not found here. It returns True when at least one unit row carries the
    ''' barcode.
    ''' </summary>
    Public Function IsExist_BarcodeUnitOfItem(ByVal byBarCode As String) As Boolean
        Try

            cmdText = "select count(*) from UnitOfItem WHERE Barcode =" & CSQ(byBarCode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsExist_BarcodeUnitOfItem")
            Return False
        End Try

    End Function



    ''' <summary>
    ''' Import form of AddBarcode: no log, errors go to _ERR, and the result is True only when a row
    ''' was inserted.
    ''' </summary>
    Public Function AddBarcode_Import(ByVal iBarcode As String, ByVal iItemCode As String) As Boolean
        Try
            cmdText = "INSERT INTO Barcode(ItemBarcode, ItemCode)"
            cmdText += " VALUES("
            cmdText += CSQ(iBarcode)
            cmdText += ", " & CSQ(iItemCode)
            cmdText += ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Moves an existing barcode to another item, keyed by the barcode value; it returns the rows
    ''' changed and writes no log.
    ''' </summary>
    Public Function EditBarcode(ByVal iBarcode As String, ByVal iItemCode As String) As Short

        Try
            cmdText = "UPDATE Barcode SET ItemCode = " & CSQ(iItemCode)
            cmdText += " WHERE ItemBarCode = " & CSQ(iBarcode)

            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to barcode!" & vbCrLf & ex.Message, "EditBarcode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Import form of EditBarcode that returns True when a barcode row changed. False means the
    ''' barcode is unknown or the update threw; only the latter writes _ERR.
    ''' </summary>
    Public Function EditBarcode_Import(ByVal iBarcode As String, ByVal iItemCode As String) As Boolean
        Try
            cmdText = "UPDATE Barcode SET ItemCode = " & CSQ(iItemCode)
            cmdText += " WHERE ItemBarCode = " & CSQ(iBarcode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one barcode by its value; unlike DeleteBarcodeByItemCode, it writes no log.
    ''' </summary>
    Public Function DeleteBarcodeByBarcode(ByVal iBarcode As String) As Short

        Try
            cmdText = "DELETE FROM Barcode"
            cmdText += " WHERE ItemBarcode = " & CSQ(iBarcode)

            recordAffect = Execute_NonQuery()

        Catch ex As Exception
            MessageBox.Show("Could not delete record from barcode!" & vbCrLf & ex.Message, "DeleteBarcodeByBarcode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Deletes every barcode of an item and logs with the delete flag when any row went.
    ''' </summary>
    Public Function DeleteBarcodeByItemCode(ByVal iItemCode As String) As Short

        Try
            cmdText = "DELETE FROM Barcode"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not delete record from barcode!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet, as table Product, with the full item grid: class and category
    ''' names, the name and price of the item's UnitStatus 2 unit, plus Factor9, SuperSKU and
    ''' Approved as ApprovedStatus. The same DataSet reference is returned.
    ''' </summary>
    Friend Function Select_Product_ListView(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT Item.ItemCode,Item.ItemDesc"
            ' Both correlated subqueries must find at most one UnitStatus 2 unit per item, or the
            ' whole statement fails; an item with none gets NULL UnitName and UnitPrice.
            cmdText += " ,(select unitName from UnitOfItem UI2 INNER JOIN Unit U2 ON UI2.UnitCode = U2.UnitCode Where ItemCode = Item.ItemCode and UnitStatus=2) as UnitName"
            cmdText += " ,(select UnitPrice from UnitOfItem Where ItemCode = Item.ItemCode and UnitStatus=2) as UnitPrice"
            cmdText += " ,Class.ClassName,Category.CategoryName"
            cmdText += " ,Item.ClassCode,Item.CategoryCode"
            cmdText += " ,Item.PackSize,Item.Cost,Item.Price,Item.Factor10,Item.IsCase,Item.NoDisc,Item.IsCancel"
            cmdText += " ,Item.Factor9"
            cmdText += " ,SuperSKU "
            cmdText += " ,Approved AS ApprovedStatus"
            cmdText += " FROM Item"
            cmdText += " INNER JOIN Category ON Item.CategoryCode = Category.CategoryCode"
            cmdText += " AND Item.ClassCode = Category.ClassCode"
            cmdText += " INNER JOIN Class ON Item.ClassCode = Class.ClassCode"
            cmdText += " ORDER BY Item.ItemCode"
            Call Fill_DataSet(dsData, "Product")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    Friend Function Select_Product_ListView_Not_Match(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT Item.ItemCode,Item.ItemDesc"
            cmdText += " ,(select unitName from UnitOfItem UI2 INNER JOIN Unit U2 ON UI2.UnitCode = U2.UnitCode Where ItemCode = Item.ItemCode and UnitStatus=2) as UnitName"
            cmdText += " ,(select UnitPrice from UnitOfItem Where ItemCode = Item.ItemCode and UnitStatus=2) as UnitPrice"
            cmdText += " ,Class.ClassName,Category.CategoryName"
            cmdText += " ,Item.ClassCode,Item.CategoryCode"
            cmdText += " ,Item.PackSize,Item.Cost,Item.Price,Item.Factor10,Item.IsCase,Item.NoDisc,Item.IsCancel"
            cmdText += " ,Item.Factor9"
            cmdText += " ,SuperSKU "
            cmdText += " ,Approved AS ApprovedStatus"
            cmdText += " FROM Item"
            cmdText += " INNER JOIN Category ON Item.CategoryCode = Category.CategoryCode"
            cmdText += " AND Item.ClassCode = Category.ClassCode"
            cmdText += " INNER JOIN Class ON Item.ClassCode = Class.ClassCode"
            cmdText += " ORDER BY Item.ItemCode"
            Call Fill_DataSet(dsData, "Product")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Single-item form of Select_Product_ListView, with the same columns and joins, filtered on
    ''' Item.ItemCode.
    ''' </summary>
    Friend Function Select_Product_ListView(ByRef dsData As DataSet, ByVal iItemCode As String) As DataSet
        Try
            cmdText = " SELECT Item.ItemCode,Item.ItemDesc"
            cmdText += " ,(select unitName from UnitOfItem UI2 INNER JOIN Unit U2 ON UI2.UnitCode = U2.UnitCode Where ItemCode = Item.ItemCode and UnitStatus=2) as UnitName"
            cmdText += " ,(select UnitPrice from UnitOfItem Where ItemCode = Item.ItemCode and UnitStatus=2) as UnitPrice"
            cmdText += " ,Class.ClassName,Category.CategoryName"
            cmdText += " ,Item.ClassCode,Item.CategoryCode"
            cmdText += " ,Item.PackSize,Item.Cost,Item.Price,Item.Factor10,Item.IsCase,Item.NoDisc,Item.IsCancel"
            cmdText += " ,Item.Factor9"
            cmdText += " ,SuperSKU "
            cmdText += " ,Approved AS ApprovedStatus"
            cmdText += " FROM Item"
            cmdText += " INNER JOIN Category ON Item.CategoryCode = Category.CategoryCode"
            cmdText += " AND Item.ClassCode = Category.ClassCode"
            cmdText += " INNER JOIN Class ON Item.ClassCode = Class.ClassCode"
            cmdText += " WHERE Item.ItemCode = " & CSQ(iItemCode)
            cmdText += " ORDER BY Item.ItemCode"
            Call Fill_DataSet(dsData, "Product")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' True when at least one Item row has the code. An error also yields False, so False cannot
    ''' tell a missing item from a failed query.
    ''' </summary>
    Friend Function Exist_Product(ByVal iItemCode As String) As Boolean

        Try
            cmdText = " SELECT COUNT(ItemCode) FROM Item WHERE ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect >= 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets Approved to 1 and resets the export markers, but only for a row still at Approved = 0.
    ''' An already approved or unknown item changes nothing and returns False. A success is logged
    ''' with the update flag and with the fifth flag set.
    ''' </summary>
    Friend Function Approved_Product(ByVal iItemCode As String) As Boolean

        Try
            ' The Approved = 0 guard makes a second approval a no-op that returns False instead of
            ' writing another log entry.
            cmdText = " UPDATE Item SET Approved = 1,Exported = 0,ExportedDate = NULL WHERE ItemCode = " & CSQ(iItemCode) & " AND Approved = 0"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Approved_Product = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 1)
                Return Approved_Product
            Else
                Return False
            End If
        Catch ex As Exception
            ' On error the function name is set to False, and execution then reaches End Function,
            ' which returns that value.
            Approved_Product = False
            MessageBox.Show(ex.Message, "Approved_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' True when the stored Approved value is above 0; an error returns False, and a missing item
    ''' gives whatever the integer scalar helper yields when no row comes back.
    ''' </summary>
    Friend Function Get_Approved(ByVal iItemCode As String) As Boolean

        Try
            cmdText = " SELECT Approved FROM Item WHERE ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


#Region "Check"
    ''' <summary>
    ''' Lists items of one class that the given van carries: with iStockDamage the van must hold
    ''' damaged quantity above zero, otherwise on-hand quantity above zero. The optional salesman
    ''' group filter narrows the list further, and only approved, non-cancelled items are kept.
    ''' </summary>
    Friend Function Select_Product_Class(ByRef dsData As DataSet, ByVal iVanNo As String, ByVal iClassCode As String, ByVal iStockDamage As Boolean, Optional ByVal iSalesNo As String = "") As DataSet

        Try
            cmdText = " SELECT ItemCode, ItemDesc, Cost, Price, PackSize, ClassCode, CategoryCode, IsCancel, VatStatus, UnitName" & _
                         ", Weight, TaxCode, Factor1, Factor2, Factor3, Factor4, Factor5, Factor6, Factor7, Factor8, Factor9, Factor10, Mix" & _
                         ", IsCase, NoDisc FROM Item WHERE ClassCode = " & CSQ(iClassCode)
            ' Each added filter starts with AND because the ClassCode condition already opened the
            ' WHERE clause. The Approved and IsCancel conditions are appended last, just before
            ' ORDER BY, which must stay the final clause.
            If iStockDamage Then
                cmdText += " AND ItemCode IN (SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(iVanNo) & " AND DamageQty > 0)"
            Else
                cmdText += " AND ItemCode IN (SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(iVanNo) & " AND OnhandQty > 0)"
            End If

            If iSalesNo.Length > 0 Then
                cmdText += " AND ItemCode "
                cmdText += " IN (SELECT DISTINCT ItemCode FROM ProductGroupDetail " & _
                " WHERE GroupCode = (SELECT GroupCode FROM Sales WHERE SalesNo = " & CSQ(iSalesNo) & "))"
            End If
            cmdText += " AND Approved = 1 AND IsCancel = 0 ORDER BY ItemCode"

            Call Fill_DataSet(dsData, "Product")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function
    ''' <summary>
    ''' Category form of Select_Product_Class, with the same van stock, salesman group and approval
    ''' filters.
    ''' </summary>
    Friend Function Select_Product_Category(ByRef dsData As DataSet, ByVal iVanNo As String, ByVal iCategoryCode As String, ByVal iStockDamage As Boolean, Optional ByVal iSalesNo As String = "") As DataSet

        Try
            cmdText = " SELECT ItemCode, ItemDesc, Cost, Price, PackSize, ClassCode, CategoryCode, IsCancel, VatStatus, UnitName" & _
                        ", Weight, TaxCode, Factor1, Factor2, Factor3, Factor4, Factor5, Factor6, Factor7, Factor8, Factor9, Factor10, Mix" & _
                        ", IsCase, NoDisc FROM Item WHERE CategoryCode = " & CSQ(iCategoryCode)
            If iStockDamage Then
                cmdText += " AND ItemCode IN (SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(iVanNo) & " AND DamageQty > 0)"
            Else
                cmdText += " AND ItemCode IN (SELECT DISTINCT ItemCode FROM StockOnVan WHERE VanNo = " & CSQ(iVanNo) & " AND OnhandQty > 0)"
            End If
            If iSalesNo.Length > 0 Then
                cmdText += " AND ItemCode "
                cmdText += " IN (SELECT DISTINCT ItemCode FROM ProductGroupDetail " & _
                " WHERE GroupCode = (SELECT GroupCode FROM Sales WHERE SalesNo = " & CSQ(iSalesNo) & "))"
            End If
            cmdText += " AND Approved = 1 AND IsCancel = 0 ORDER BY ItemCode"

            Call Fill_DataSet(dsData, "Product")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function
    ''' <summary>
    ''' Report list of approved items, optionally limited to an inclusive ItemCode range. The range
    ''' applies only when both bounds are non-empty; with one bound blank, the whole approved list
    ''' is returned.
    ''' </summary>
    Friend Function Select_Product_RPT(ByRef dsData As DataSet, Optional ByVal _fromItemCode As String = "", Optional ByVal _toItemCode As String = "") As Boolean
        Try
            cmdText = " SELECT ItemCode, ItemDesc FROM Item WHERE Approved = 1"
            ' ItemCode is compared as text, so the range "A100" to "A200" also contains "A1500",
            ' since "A15" sorts between "A10" and "A20". And evaluates both sides, so Nothing for
            ' either bound throws and the catch returns False.
            If _fromItemCode.Length > 0 And _toItemCode.Length > 0 Then
                cmdText += " AND ItemCode >=" & CSQ(_fromItemCode)
                cmdText += " AND ItemCode <=" & CSQ(_toItemCode)
            End If
            cmdText += " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Item")
            Select_Product_RPT = True
        Catch ex As Exception
            Select_Product_RPT = False
            MessageBox.Show(ex.Message, "Select_Product_RPT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Select_Product_RPT
    End Function
    ''' <summary>
    ''' Fills the caller's DataSet with the items in a comma-separated list. A list that fails
    ''' IsItemCodeList leaves the DataSet untouched, and no message appears.
    ''' </summary>
    Friend Function Select_Product_ByItemCode(ByRef dsData As DataSet, ByVal StringItemCode As String) As DataSet

        Try
            If IsItemCodeList(StringItemCode) Then
                ' The list is placed inside IN ( ) as written, so each entry must already be a
                ' quoted literal or a bare token of letters, digits and underscores.
                cmdText = " SELECT SuperSKU,ItemCode,ItemDesc FROM Item WHERE ItemCode IN (" & StringItemCode & ") ORDER BY ItemCode"
                Call Fill_DataSet(dsData, "Item")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_ByItemCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function
    ''' <summary>
    ''' Codes and descriptions of all items, placed in table Item of the caller's DataSet.
    ''' </summary>
    Friend Function Select_Product_GroupPromotion(ByRef dsData As DataSet) As DataSet

        Try
            cmdText = " SELECT ItemCode,ItemDesc FROM Item ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Item")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_GroupPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function

    ''' <summary>
    ''' Same shape as the parameterless overload, limited to one class.
    ''' </summary>
    Friend Function Select_Product_GroupPromotion_Class(ByRef dsData As DataSet, ByVal iClassCode As String) As DataSet

        Try
            cmdText = " SELECT ItemCode,ItemDesc FROM Item WHERE ClassCode = " & CSQ(iClassCode) & " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Item")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_GroupPromotion_Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function
    ''' <summary>
    ''' Same shape, limited to one category.
    ''' </summary>
    Friend Function Select_Product_GroupPromotion_Category(ByRef dsData As DataSet, ByVal iCategoryCode As String) As DataSet

        Try
            cmdText = " SELECT ItemCode,ItemDesc FROM Item WHERE CategoryCode = " & CSQ(iCategoryCode) & " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Item")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_GroupPromotion_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function
    ''' <summary>
    ''' Same shape, limited to one class and category pair.
    ''' </summary>
    Friend Function Select_Product_GroupPromotion(ByRef dsData As DataSet, ByVal iClassCode As String, ByVal iCategoryCode As String) As DataSet

        Try
            cmdText = " SELECT ItemCode,ItemDesc FROM Item WHERE ClassCode = " & CSQ(iClassCode) & " AND CategoryCode = " & CSQ(iCategoryCode) & " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Item")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product_GroupPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function

#Region "Product_Select_Check"
    ''' <summary>
    ''' Adds a constant UseChecked column of 0 to every row, giving a grid a per-row flag that
    ''' starts cleared; the other _Check methods return the same shape.
    ''' </summary>
    Friend Function Select_Product_Check(ByRef dsData As DataSet) As DataSet

        Try
            cmdText = " SELECT 0 AS UseChecked,SuperSKU,ItemCode,ItemDesc FROM Item ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Same checklist, limited to one class and category pair.
    ''' </summary>
    Friend Function Select_Product_Check(ByRef dsData As DataSet, ByVal iClassCode As String, ByVal iCategoryCode As String) As DataSet

        Try
            cmdText = " SELECT 0 AS UseChecked,SuperSKU,ItemCode,ItemDesc FROM Item WHERE ClassCode = " & CSQ(iClassCode) & " AND CategoryCode = " & CSQ(iCategoryCode) & " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    Friend Function Select_Product_ByClass_Check(ByRef dsData As DataSet, ByVal iClassCode As String) As DataSet

        Try
            cmdText = " SELECT 0 AS UseChecked,SuperSKU,ItemCode,ItemDesc FROM Item WHERE ClassCode = " & CSQ(iClassCode) & " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    Friend Function Select_Product_ByCategory_Check(ByRef dsData As DataSet, ByVal iCategoryCode As String) As DataSet

        Try
            cmdText = " SELECT 0 AS UseChecked,SuperSKU,ItemCode,ItemDesc FROM Item WHERE CategoryCode = " & CSQ(iCategoryCode) & " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
#End Region


#Region "Product_Select_Check_NotSet_SuperSKU"
    ''' <summary>
    ''' Boolean overload: with the flag set, only items whose SuperSKU is empty or NULL are listed.
    ''' It returns True after filling, or False from the catch.
    ''' </summary>
    Friend Function Select_Product_Check(ByRef dsData As DataSet, ByVal xItemcode_Not_Set_SuperSKU As Boolean) As Boolean

        Try
            cmdText = " SELECT 0 AS UseChecked,SuperSKU,ItemCode,ItemDesc FROM Item"
            If xItemcode_Not_Set_SuperSKU Then
                cmdText += " WHERE (SuperSKU = '' OR SuperSKU IS NULL)"
            End If
            cmdText += " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")
            Return True
        Catch ex As Exception
            Select_Product_Check = False
            MessageBox.Show(ex.Message, "Select_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    ''' <summary>
    ''' Class and category form of the Boolean checklist; the SuperSKU condition is joined with AND
    ''' because the WHERE clause already exists.
    ''' </summary>
    Friend Function Select_Product_Check(ByRef dsData As DataSet, ByVal iClassCode As String, ByVal iCategoryCode As String, ByVal xItemcode_Not_Set_SuperSKU As Boolean) As Boolean

        Try
            cmdText = " SELECT 0 AS UseChecked,SuperSKU,ItemCode,ItemDesc FROM Item WHERE ClassCode = " & CSQ(iClassCode) & _
                                                                                   " AND CategoryCode = " & CSQ(iCategoryCode)
            If xItemcode_Not_Set_SuperSKU Then
                cmdText += " AND (SuperSKU = '' OR SuperSKU IS NULL)"
            End If
            cmdText += " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")
            Return True
        Catch ex As Exception
            Select_Product_Check = False
            MessageBox.Show(ex.Message, "Select_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    ''' <summary>
    ''' Class-only form of the Boolean checklist with the same optional empty-SuperSKU filter.
    ''' </summary>
    Friend Function Select_Product_ByClass_Check(ByRef dsData As DataSet, ByVal iClassCode As String, ByVal xItemcode_Not_Set_SuperSKU As Boolean) As Boolean

        Try
            cmdText = " SELECT 0 AS UseChecked,SuperSKU,ItemCode,ItemDesc FROM Item WHERE ClassCode = " & CSQ(iClassCode)
            If xItemcode_Not_Set_SuperSKU Then
                cmdText += " AND (SuperSKU = '' OR SuperSKU IS NULL)"
            End If
            cmdText += " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")
            Return True
        Catch ex As Exception
            Select_Product_ByClass_Check = False
            MessageBox.Show(ex.Message, "Select_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    ''' <summary>
    ''' Category-only form of the Boolean checklist with the same optional empty-SuperSKU filter.
    ''' </summary>
    Friend Function Select_Product_ByCategory_Check(ByRef dsData As DataSet, ByVal iCategoryCode As String, ByVal xItemcode_Not_Set_SuperSKU As Boolean) As Boolean

        Try
            cmdText = " SELECT 0 AS UseChecked,SuperSKU,ItemCode,ItemDesc FROM Item WHERE CategoryCode = " & CSQ(iCategoryCode)
            If xItemcode_Not_Set_SuperSKU Then
                cmdText += " AND (SuperSKU = '' OR SuperSKU IS NULL)"
            End If
            cmdText += " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")
            Return True
        Catch ex As Exception
            Select_Product_ByCategory_Check = False
            MessageBox.Show(ex.Message, "Select_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
#End Region


    ''' <summary>
    ''' COUNT(DISTINCT ItemCode) with an ItemCode filter can only be 0 or 1, so the test reduces to
    ''' whether Transac_Detail mentions the item at all; errors also return False.
    ''' </summary>
    Friend Function Exists_Transac(ByVal iItemCode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(DISTINCT ItemCode) FROM Transac_Detail"
            cmdText += " WHERE ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect >= 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

    '--Function For Order Module
    Friend Function Get_BigUnitFactor(ByVal ItemCode As String) As Double
        ' Returns the largest UnitFactor among the item's units that have a Unit row, because the
        ' descending order puts it first: factors 1, 12 and 24 give 24. The value passes through
        ' this Single local before being returned as Double, and an error gives 0.
        Dim sFact As Single = 0
        Try
            cmdText = " SELECT UOI.UnitFactor" & _
            " FROM UnitOfItem UOI" & _
            " INNER JOIN Unit ON UOI.UnitCode = Unit.UnitCode" & _
            " WHERE UOI.ItemCode = " & CSQ(ItemCode) & _
            " ORDER BY UOI.UnitFactor DESC"

            sFact = Me.Execute_Scalar_Double
        Catch ex As Exception
            sFact = 0
        End Try


        Return sFact
    End Function

    ''' <summary>
    ''' Returns the item's VatStatus text, or an empty string when the query throws.
    ''' </summary>
    Friend Function Get_VatStatus(ByVal xItemCode As String) As String
        Dim xVatStatus As String = ""

        Try
            cmdText = "select VatStatus from item where ItemCode =" & CSQ(xItemCode)
            xVatStatus = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_VatStatus")
        End Try

        Return xVatStatus

    End Function


    ''' <summary>
    ''' Returns the largest unit factor not above the quantity: with factors 1, 6 and 24, a quantity
    ''' of 10 gives 6 and a quantity of 30 gives 24. Errors give 0.
    ''' </summary>
    Friend Function Get_UnitFactor(ByVal xItemCode As String, ByVal xQty As Integer) As Double
        Dim UnitFactor As Single = 0

        Try
            cmdText = " SELECT UnitFactor FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) & _
                      " AND UnitFactor <= " & xQty & _
                      " ORDER BY UnitFactor DESC"

            ' UnitFactor is Single, so the Double from the helper is narrowed here and widened
            ' again on return.
            UnitFactor = Execute_Scalar_Double()
        Catch ex As Exception
            UnitFactor = 0
        End Try

        Return UnitFactor
    End Function

    ''' <summary>
    ''' Returns the item's on-hand quantity on one van from StockOnVan, or 0 on error.
    ''' </summary>
    Friend Function Get_StockOnhandQty(ByVal xVanNo As String, ByVal xItemCode As String) As Integer
        Dim xStockOnhandQty As Integer = 0

        Try
            cmdText = " SELECT OnhandQty FROM StockOnVan WHERE VanNo = " & CSQ(xVanNo) & " AND ItemCode = " & CSQ(xItemCode)
            xStockOnhandQty = Execute_Scalar_Integer()
        Catch ex As Exception
            xStockOnhandQty = 0
        End Try

        Return xStockOnhandQty
    End Function

    ''' <summary>
    ''' Export source of item columns with their barcodes. The left join keeps items without a
    ''' barcode, with NULL ItemBarcode, and repeats an item once per barcode. With xModifiedOnly,
    ''' only rows whose Exported is 0 or NULL are listed, meaning items added, edited or approved
    ''' since Export_Product last marked them.
    ''' </summary>
    Friend Function Select_Product_Export(ByRef dsData As DataSet, ByVal xModifiedOnly As Boolean) As Boolean

        Try
            cmdText = " SELECT I.ItemCode,I.ItemDesc,I.Cost,I.Price,I.ClassCode,I.CategoryCode,I.IsCancel " & _
            ",I.VatStatus,I.UnitName,I.TaxCode " & _
            ",I.Factor1,I.Factor2,I.Factor3,I.Factor4,I.Factor5,I.Factor6,I.Factor7,I.Factor8,I.Factor9,I.Factor10 " & _
            ",I.Mix,I.IsCase,I.NoDisc,I.Approved " & _
            ",B.ItemBarcode FROM Item I LEFT OUTER JOIN Barcode B ON I.ItemCode = B.ItemCode"
            If xModifiedOnly Then
                cmdText += " WHERE (I.Exported = 0 OR I.Exported IS NULL)"
            End If

            cmdText += " ORDER BY I.ItemCode"

            Fill_DataSet(dsData, "Product")

            Select_Product_Export = True
        Catch ex As Exception
            Select_Product_Export = False
            MessageBox.Show(ex.Message, "Select_Product_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Select_Product_Export
    End Function

    ''' <summary>
    ''' Checking list of all items with class and category names and barcodes. The left joins keep
    ''' items whose class, category or barcode rows are missing, with NULLs in those columns.
    ''' </summary>
    Friend Function Select_Product_Export_Recheck(ByRef dsData As DataSet, ByVal xModifiedOnly As Boolean) As Boolean

        Try
            cmdText = " SELECT I.ItemCode,I.ItemDesc,I.Cost,I.Price,I.ClassCode,I.CategoryCode,I.IsCancel " & _
            ",Class.ClassName,C.CategoryName " & _
            ",B.ItemBarcode FROM Item I LEFT OUTER JOIN Class ON I.ClassCode = Class.ClassCode LEFT OUTER JOIN Category C ON I.CategoryCode = C.CategoryCode LEFT OUTER JOIN Barcode B ON I.ItemCode = B.ItemCode"


            cmdText += " ORDER BY I.ItemCode"

            Fill_DataSet(dsData, "Product")

            Select_Product_Export_Recheck = True
        Catch ex As Exception
            Select_Product_Export_Recheck = False
            MessageBox.Show(ex.Message, "Select_Product_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Select_Product_Export_Recheck
    End Function

    ''' <summary>
    ''' Lists the code and description of items that appear in GroupPriceList under PriceListNo '1';
    ''' the barcode left join can list an item once per barcode.
    ''' </summary>
    Friend Function Select_Product_PriceList_Export_Recheck(ByRef dsData As DataSet, ByVal xModifiedOnly As Boolean) As Boolean

        Try
            cmdText = " SELECT I.ItemCode,I.ItemDesc" & _
            " FROM Item I LEFT OUTER JOIN Class ON I.ClassCode = Class.ClassCode LEFT OUTER JOIN Category C ON I.CategoryCode = C.CategoryCode LEFT OUTER JOIN Barcode B ON I.ItemCode = B.ItemCode" & _
            " WHERE I.ItemCode IN (SELECT DISTINCT ItemCode FROM GroupPriceList WHERE PriceListNo = '1')"


            cmdText += " ORDER BY I.ItemCode"

            Fill_DataSet(dsData, "Product")

            Select_Product_PriceList_Export_Recheck = True
        Catch ex As Exception
            Select_Product_PriceList_Export_Recheck = False
            MessageBox.Show(ex.Message, "Select_Product_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Select_Product_PriceList_Export_Recheck
    End Function

    ''' <summary>
    ''' Returns the unit code of the item's smallest-factor unit, which comes first in ascending
    ''' order: with units of factor 1 and 12, the factor-1 unit's code is returned. Errors give an
    ''' empty string.
    ''' </summary>
    Friend Function Get_Smallest_UnitCode(ByVal xItemCode As String) As String
        Dim UnitCode As String
        Try
            cmdText = " SELECT UnitCode FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) & _
                      " ORDER BY UnitFactor ASC"

            UnitCode = Execute_Scalar_String()
        Catch ex As Exception
            UnitCode = ""
        End Try

        Return UnitCode
    End Function

    ''' <summary>
    ''' Returns the price of that same smallest-factor unit, or 0 on error.
    ''' </summary>
    Friend Function Get_Smallest_UnitPrice(ByVal xItemCode As String) As Double
        Dim UnitPrice As Double
        Try
            cmdText = " SELECT UnitPrice FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) & _
                      " ORDER BY UnitFactor ASC"

            UnitPrice = Execute_Scalar_Double()
        Catch ex As Exception
            UnitPrice = 0
        End Try

        Return UnitPrice
    End Function

    ''' <summary>
    ''' Returns the default unit: among units with UnitStatus '2' or no status, the one with the
    ''' largest factor. With a factor-1 unit of NULL status and a factor-12 unit of status 2, the
    ''' factor-12 unit wins. The next three methods use the same filter and order, so they read the
    ''' same row.
    ''' </summary>
    Friend Function Get_Default_UnitCode(ByVal xItemCode As String) As String
        Dim UnitCode As String
        Try
            cmdText = " SELECT UnitCode FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) & _
                      " AND (UnitStatus = '2' OR UnitStatus IS NULL) ORDER BY UnitFactor DESC"

            UnitCode = Execute_Scalar_String()
        Catch ex As Exception
            UnitCode = ""
        End Try

        Return UnitCode
    End Function

    ''' <summary>
    ''' Returns the factor of the default unit chosen above, or 0 on error.
    ''' </summary>
    Friend Function Get_Default_UnitFactor(ByVal xItemCode As String) As Double
        Dim UnitFactor As Double
        Try
            cmdText = " SELECT UnitFactor FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) & _
                      " AND (UnitStatus = '2' OR UnitStatus IS NULL) ORDER BY UnitFactor DESC"

            UnitFactor = Execute_Scalar_Double()
        Catch ex As Exception
            UnitFactor = 0
        End Try

        Return UnitFactor
    End Function

    ''' <summary>
    ''' Returns the price of the default unit chosen above, or 0 on error.
    ''' </summary>
    Friend Function Get_Default_UnitPrice(ByVal xItemCode As String) As Double
        Dim UnitPrice As Double
        Try
            cmdText = " SELECT UnitPrice FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) & _
                      " AND (UnitStatus = '2' OR UnitStatus IS NULL) ORDER BY UnitFactor DESC"

            UnitPrice = Execute_Scalar_Double()
        Catch ex As Exception
            UnitPrice = 0
        End Try

        Return UnitPrice
    End Function

    ''' <summary>
    ''' Returns the barcode of that same default unit row, or an empty string on error.
    ''' </summary>
    Friend Function Get_Defualt_Barcode(ByVal xItemCode As String) As String
        Dim xDefaultBarcode As String
        Try
            cmdText = " SELECT Barcode FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) & _
                      " AND (UnitStatus = '2' OR UnitStatus IS NULL) ORDER BY UnitFactor DESC"

            xDefaultBarcode = Execute_Scalar_String()
        Catch ex As Exception
            xDefaultBarcode = ""
        End Try

        Return xDefaultBarcode
    End Function

    '------PriceList-----------
    Friend Function Get_PriceList_Smallest_UnitPrice(ByVal xItemCode As String, ByVal xPriceListNo As String) As Double
        ' Returns the GroupPriceList price for one price list and item, taking the row with the
        ' smallest UnitFactor; 0 on error.
        Dim UnitPrice As Double
        Try
            cmdText = " SELECT UnitPrice FROM GroupPriceList WHERE PriceListNo = " & CSQ(xPriceListNo) & _
                      " AND ItemCode = " & CSQ(xItemCode) & _
                      " ORDER BY UnitFactor ASC"

            UnitPrice = Execute_Scalar_Double()
        Catch ex As Exception
            UnitPrice = 0
        End Try

        Return UnitPrice
    End Function

    Friend Function Get_PriceList_Default_UnitPrice(ByVal xItemCode As String, ByVal xPriceListNo As String) As Double
        ' Same price-list lookup, but it takes the row with the largest UnitFactor.
        Dim UnitPrice As Double
        Try
            cmdText = " SELECT UnitPrice FROM GroupPriceList WHERE PriceListNo = " & CSQ(xPriceListNo) & _
                      " AND ItemCode = " & CSQ(xItemCode) & _
                      " ORDER BY UnitFactor DESC"

            UnitPrice = Execute_Scalar_Double()
        Catch ex As Exception
            UnitPrice = 0
        End Try

        Return UnitPrice
    End Function

    ''' <summary>
    ''' Marks the item exported with the server's GETDATE() time, but only while it is still
    ''' unexported. It returns True even when no row changed, such as for an item already marked,
    ''' and False only on error. AddProduct, EditProduct and Approved_Product clear the mark again.
    ''' </summary>
    Friend Function Export_Product(ByVal xItemCode As String) As Boolean

        Try
            cmdText = " UPDATE Item SET Exported = 1 ,ExportedDate = GETDATE() WHERE ItemCode = " & CSQ(xItemCode) & " AND (Exported = 0 OR Exported IS NULL)"

            recordAffect = Execute_NonQuery()

            Export_Product = True
        Catch ex As Exception
            Export_Product = False
            MessageBox.Show(ex.Message, "Export_Product", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Export_Product
    End Function

    '-----SuperSKU Module-----
    Friend Function Select_Product_SuperSKU(ByRef dsData As DataSet, ByVal xSuperSKUOnly As Boolean) As Boolean

        ' Candidate SuperSKU list: with xSuperSKUOnly, only self-referencing items; otherwise
        ' items with no SuperSKU as well. The UNION adds item '612878' whenever it exists and
        ' removes duplicate rows, and ORDER BY sorts the combined result.
        Try
            cmdText = " SELECT SuperSKU, ItemCode,ItemDesc FROM Item"
            If xSuperSKUOnly Then
                cmdText += " WHERE (SuperSKU = ItemCode)"
            Else
                cmdText += " WHERE (SuperSKU = ItemCode OR SuperSKU IS NULL OR SuperSKU = '')"
            End If
            cmdText += " UNION SELECT SuperSKU,ItemCode,ItemDesc FROM Item WHERE (ItemCode = '612878')"
            cmdText += " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "SuperSKU")
            Return True
        Catch ex As Exception
            Select_Product_SuperSKU = False
            MessageBox.Show(ex.Message, "Select_Product_SuperSKU", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Same candidate list plus the given item itself through the UNION, so that item is present
    ''' even when its own SuperSKU points elsewhere.
    ''' </summary>
    Friend Function Select_Product_SuperSKU_Include_Current_Item(ByRef dsData As DataSet, ByVal xItemCode As String, ByVal xSuperSKUOnly As Boolean) As Boolean

        Try
            cmdText = " SELECT SuperSKU, ItemCode,ItemDesc FROM Item WHERE ItemCode = " & CSQ(xItemCode) & _
                      " UNION"
            cmdText += " SELECT SuperSKU, ItemCode,ItemDesc FROM Item"
            If xSuperSKUOnly Then
                cmdText += " WHERE (SuperSKU = ItemCode)"
            Else
                cmdText += " WHERE (SuperSKU = ItemCode OR SuperSKU IS NULL OR SuperSKU = '')"
            End If
            cmdText += " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "SuperSKU")
            Return True
        Catch ex As Exception
            Select_Product_SuperSKU_Include_Current_Item = False
            MessageBox.Show(ex.Message, "Select_Product_SuperSKU", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    Friend Function Get_Product_SuperSKU(ByVal xSuperSKU As String) As Boolean

        Try
            cmdText = " SELECT ItemCode,ItemDesc ,SuperSKU FROM Item WHERE ItemCode = SuperSKU AND ItemCode = " & CSQ(xSuperSKU)
            Return True
        Catch ex As Exception
            Get_Product_SuperSKU = False
            MessageBox.Show(ex.Message, "Get_Product_SuperSKU", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Lists every item whose SuperSKU equals the given code, including the code's own row when it
    ''' points to itself.
    ''' </summary>
    Friend Function Select_Product_By_SuperSKU(ByRef dsData As DataSet, ByVal xSuperSKU As String) As Boolean

        Try
            cmdText = " SELECT ItemCode,ItemDesc FROM Item WHERE SuperSKU = " & CSQ(xSuperSKU) & " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")
            Return True
        Catch ex As Exception
            Select_Product_By_SuperSKU = False
            MessageBox.Show(ex.Message, "Select_Product_By_SuperSKU", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Empties SuperSKU on every item pointing to the given code, the self-referencing row
    ''' included. It returns True and writes a log entry only when some row changed; otherwise it
    ''' returns the default False.
    ''' </summary>
    Friend Function Clear_Product_SuperSKU(ByVal xSuperSKU As String) As Boolean

        Try
            cmdText = " UPDATE Item SET SuperSKU = '' WHERE SuperSKU = " & CSQ(xSuperSKU)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Clear_Product_SuperSKU = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            Clear_Product_SuperSKU = False
            MessageBox.Show(ex.Message, "Update_Product_SuperSKU", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Points one item at a SuperSKU; it returns False when the item code matched nothing, and logs
    ''' with the update flag on success.
    ''' </summary>
    Friend Function Update_Product_SuperSKU(ByVal xItemCode As String, ByVal xSuperSKU As String) As Boolean

        Try
            cmdText = " UPDATE Item SET SuperSKU = " & CSQ(xSuperSKU) & " WHERE ItemCode = " & CSQ(xItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Update_Product_SuperSKU = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            Update_Product_SuperSKU = False
            MessageBox.Show(ex.Message, "Update_Product_SuperSKU", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    ''' <summary>
    ''' Points every item in the comma-separated list at the SuperSKU in one statement. A list that
    ''' fails IsItemCodeList returns False without running anything or showing a message.
    ''' </summary>
    Friend Function Update_Product_SuperSKU_Selected(ByVal xSuperSKU As String, ByVal xSelected_ItemCode As String) As Boolean

        Try
            If IsItemCodeList(xSelected_ItemCode) Then
                cmdText = " UPDATE Item SET SuperSKU = " & CSQ(xSuperSKU) & " WHERE ItemCode IN (" & xSelected_ItemCode & ")"
                recordAffect = Execute_NonQuery()
                If recordAffect > 0 Then
                    Update_Product_SuperSKU_Selected = True
                    LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                End If
            End If
        Catch ex As Exception
            Update_Product_SuperSKU_Selected = False
            MessageBox.Show(ex.Message, "Update_Product_SuperSKU_Selected", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Accepts a list such as 'A1', N'B''2', C3: each entry is either a single-quoted literal with
    ''' an optional N prefix and doubled inner quotes, or a bare run of letters, digits and
    ''' underscores. Entries are separated by commas with optional spaces. At least one entry is
    ''' required, so an empty or all-space string fails, as does 'A1' 'B2' without a comma.
    ''' </summary>
    Private Shared Function IsItemCodeList(ByVal value As String) As Boolean
        Return value IsNot Nothing AndAlso Regex.IsMatch(value, "^\s*(?:N?'(?:[^']|'')*'|[A-Za-z0-9_]+)(?:\s*,\s*(?:N?'(?:[^']|'')*'|[A-Za-z0-9_]+))*\s*$")
    End Function

    ''' <summary>
    ''' True when any item, including the given code's own row, has this SuperSKU; errors also
    ''' return False.
    ''' </summary>
    Friend Function Exist_Product_SuperSKU(ByVal xSuperSKU As String) As Boolean

        Try
            cmdText = " SELECT COUNT(ItemCode) FROM Item WHERE SuperSKU = " & CSQ(xSuperSKU)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect >= 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    '----Product By Stock--------------
    Friend Function Select_Product_by_Stock(ByRef dsData As DataSet, ByVal xVanNo As String) As Boolean

        ' Joins van stock to full Item rows for one van, keeping lines with on-hand or damaged
        ' quantity above zero, ordered by van and then item. The VanNo test sits in the inner
        ' join's ON clause, where it filters the same as it would in WHERE. Item.* adds a second
        ' ItemCode column next to S.ItemCode.
        Try
            cmdText = " SELECT S.VanNo, S.ItemCode, S.OnhandQty, S.DamageQty , Item.* FROM StockOnVan S INNER JOIN Item ON S.ItemCode = Item.Itemcode" & _
                      " AND S.VanNo = " & CSQ(xVanNo) & _
                      " WHERE (S.OnhandQty > 0 Or S.DamageQty > 0) ORDER BY S.VanNo, S.ItemCode"
            Call Fill_DataSet(dsData, "ProductStock")
            Select_Product_by_Stock = True
        Catch ex As Exception
            Select_Product_by_Stock = False
            MessageBox.Show(ex.Message, "Select_Product_by_Stock", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Select_Product_by_Stock
    End Function

End Class
