' Reads and writes price list headers in the GroupPrice table, and each list's per-item, per-unit
' prices in GroupPriceList. Every method builds its SQL text in the inherited cmdText and then
' calls an inherited Execute_* or Fill_DataSet helper that takes no command argument, so the
' assignment must come right before that call. Most interactive methods show a MessageBox on
' failure and return the affected row count, and most writes pass the statement to
' LANRERO.Save_Log only when a row changed. The _Import variants and the parameterized deletes
' return a Boolean and leave the reason in _ERR instead. Option Compare Text makes the file's own
' string tests, such as the driver and connection type checks, ignore case.
Option Compare Text

Public Class PriceList
    Inherits Database
#Region "Variable"

#Region "Plulbic Structure Variable"
    ''' <summary>
    ''' One GroupPrice header row. IsRecord is set only by GetGroupPrice, to tell a found row from
    ''' an empty result. CompanyID is neither written nor read by any method in this class.
    ''' </summary>
    Public Structure PriceListType
        Public IsRecord As Boolean
        Public PriceListNo As String 'varchar(20)
        Public PriceListDesc As String 'varchar(200)
        Friend CompanyID As String 'varchar(20) Primary Key
        Friend Approved As Short 'tinyint
        Friend PriceRequest As Short 'tinyint
    End Structure
    ''' <summary>
    ''' One GroupPriceList row. The updates and Exist_PriceListItem key it on PriceListNo, ItemCode
    ''' and UnitCode together, so one item can hold a separate price for each unit. UnitVat is
    ''' written only by AddPriceListItem: the import insert and both item updates leave it out.
    ''' </summary>
    Public Structure PriceListItemType
        Public IsRecord As Boolean
        Public PriceListNo As String 'varchar(20)
        Public ItemCode As String 'varchar(20)
        Public UnitCode As String
        Public UnitFactor As Double
        Public UnitPrice As Double 'money
        Public UnitVat As Double
        Friend CompanyID As String 'varchar(20) Primary Key
    End Structure
#End Region
    ''' <summary>
    ''' Written by the _Import methods and the parameterized delete overloads when they fail. No
    ''' success path clears it, so a message from an earlier failure stays until something resets
    ''' it.
    ''' </summary>
    Private _ERR As String
    Friend Property ERR() As String
        Set(ByVal rValue As String)
            ' The assigned value is ignored: any assignment, such as ERR = "x", clears the message
            ' to an empty string.
            _ERR = ""
        End Set
        Get
            Return _ERR
        End Get
    End Property
#End Region

    ' **** Add New ****
    Public Function AddPriceList(ByVal record As PriceListType) As Short
        Try

            ' Approved and PriceRequest are Short and are appended as bare numbers, so Approved =
            ' 1 and PriceRequest = 0 end the statement with ",1,0)". The text fields go through
            ' CSQ.
            cmdText = " INSERT INTO GroupPrice(PriceListNo, PriceListDesc"
            cmdText &= ", Approved,PriceRequest)"

            cmdText &= " VALUES("

            cmdText &= " " & CSQ(record.PriceListNo)
            cmdText &= "," & CSQ(record.PriceListDesc)
            cmdText &= "," & record.Approved
            cmdText &= "," & record.PriceRequest
            cmdText &= ")"

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                ' The log entry carries a 1 in the second flag position. AddPriceListItem uses the
                ' same pattern for its insert, while updates and deletes move the 1 to other
                ' positions.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not add new record to price list!" & vbCrLf & ex.Message, "AddPriceList", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try
        ' recordAffect is a shared field. If the command throws, it is reset to 0 in the Catch
        ' block, so this returns 0.
        Return recordAffect
    End Function
    ' **** End Add New ****

    ' **** Import Add New ****
    Public Function AddPriceList_Import(ByVal record As PriceListType) As Boolean
        Try

            ' PriceRequest is not in this column list, so the imported row takes whatever the
            ' table supplies for that column. Failures are reported through _ERR rather than a
            ' message box, which lets an import loop continue past a bad row.
            cmdText = " INSERT INTO GroupPrice(PriceListNo, PriceListDesc,Approved)"

            cmdText &= " VALUES("

            cmdText &= CSQ(record.PriceListNo)
            cmdText &= ", " & CSQ(record.PriceListDesc)
            cmdText &= ", " & record.Approved
            cmdText &= ")"

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                Return True
            Else
                ' A zero row count raises no exception, so _ERR_MSG is copied into _ERR to give
                ' the caller a reason to read.
                _ERR = _ERR_MSG
                Return False
            End If

        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
    ' **** End Import Add New ****

    ' **** Edid ****
    Public Function EditPriceList(ByVal record As PriceListType) As Short
        Try

            ' The row is found by PriceListNo alone. For that reason this statement can change the
            ' description and both flags, but never the list number itself.
            cmdText = " UPDATE GroupPrice SET"
            cmdText &= " PriceListDesc = " & CSQ(record.PriceListDesc)
            cmdText &= ", Approved = " & record.Approved
            cmdText &= ", PriceRequest = " & record.PriceRequest
            cmdText &= " WHERE PriceListNo = " & CSQ(record.PriceListNo)

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                ' Updates log with the 1 in the third flag position, and only when at least one
                ' row matched the number.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to price list!" & vbCrLf & ex.Message, "EditPriceList", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ' **** End Edid ****

    Public Function EditPriceList_Import(ByVal record As PriceListType) As Boolean
        Try

            ' Unlike EditPriceList, PriceRequest is not in the SET list, so an imported edit keeps
            ' the request flag already stored.
            cmdText = " UPDATE GroupPrice SET"
            cmdText &= " PriceListDesc = " & CSQ(record.PriceListDesc)
            cmdText &= ",Approved = " & record.Approved
            cmdText &= " WHERE PriceListNo = " & CSQ(record.PriceListNo)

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

    Public Function AddPriceListItem_Import(ByVal record As PriceList.PriceListItemType) As Boolean
        Try
            ' UnitVat is absent here, unlike AddPriceListItem, so imported item rows get the
            ' table's own value for it.
            cmdText = "INSERT INTO GroupPriceList(PriceListNo, ItemCode, UnitCode, UnitFactor, UnitPrice)"

            cmdText &= " VALUES("

            cmdText &= CSQ(record.PriceListNo)
            cmdText &= ", " & CSQ(record.ItemCode)
            cmdText &= ", " & CSQ(record.UnitCode)
            cmdText &= ", " & record.UnitFactor
            cmdText &= ", " & record.UnitPrice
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

    Public Function EditPriceListItem_Import(ByVal record As PriceList.PriceListItemType) As Boolean
        Try
            ' Only UnitFactor and UnitPrice change. Because of the three-part WHERE, a list
            ' holding the same item under PCS and BOX updates just the row for record.UnitCode.
            cmdText = " UPDATE GroupPriceList SET"
            cmdText &= " UnitFactor = " & record.UnitFactor
            cmdText &= ", UnitPrice = " & record.UnitPrice
            cmdText &= " WHERE PriceListNo = " & CSQ(record.PriceListNo)
            cmdText &= " AND ItemCode = " & CSQ(record.ItemCode)
            cmdText &= " AND UnitCode = " & CSQ(record.UnitCode)

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                Return True
            Else
                ' When no row matched, _ERR_MSG is copied, as in the other import methods.
                _ERR = _ERR_MSG
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' With no WHERE clause this removes every header row. Item rows in GroupPriceList are removed
    ''' separately, by the DeleteGroupPriceList overloads.
    ''' </summary>
    Public Function DeleteGroupPrice() As Boolean
        Try
            cmdText = "DELETE FROM GroupPrice"
            recordAffect = Execute_NonQuery()

            ' Zero deleted rows still counts as success. False comes only from a negative count or
            ' from the Catch after a message box.
            If recordAffect >= 0 Then
                Return True 'find PriceListNo or not find
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from price list!" & vbCrLf & ex.Message, "DeleteGroupPrice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the same statement as DeletePriceListByPriceNo, but reports through _ERR and a Boolean,
    ''' with no message box and no log entry.
    ''' </summary>
    Public Function DeleteGroupPrice(ByVal iPriceListNo As String) As Boolean
        Try
            cmdText = "DELETE FROM GroupPrice WHERE PriceListNo = " & CSQ(iPriceListNo)
            recordAffect = Execute_NonQuery()

            If recordAffect >= 0 Then
                Return True 'find PriceListNo or not find
            Else
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Empties GroupPriceList for every list at once. Failure is shown in a message box, as in the
    ''' parameterless DeleteGroupPrice.
    ''' </summary>
    Public Function DeleteGroupPriceList() As Boolean
        Try
            cmdText = "DELETE FROM GroupPriceList"
            recordAffect = Execute_NonQuery()

            If recordAffect >= 0 Then
                Return True 'find PriceListNo or not find
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from group price list!" & vbCrLf & ex.Message, "DeleteGroupPriceList", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every unit row of every item in that one list. Zero matches still returns True.
    ''' </summary>
    Public Function DeleteGroupPriceList(ByVal iPriceListNo As String) As Boolean
        Try
            cmdText = "DELETE FROM GroupPriceList WHERE PriceListNo = " & CSQ(iPriceListNo)
            recordAffect = Execute_NonQuery()

            If recordAffect >= 0 Then
                Return True 'find PriceListNo or not find
            Else
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' UnitCode is not in the WHERE, so every unit row of the item in that list goes. For example,
    ''' both the PCS and the BOX prices are removed.
    ''' </summary>
    Public Function DeleteGroupPriceList(ByVal iPriceListNo As String, ByVal iItemCode As String) As Boolean
        Try
            cmdText = "DELETE FROM GroupPriceList WHERE PriceListNo = " & CSQ(iPriceListNo) & " AND ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()

            If recordAffect >= 0 Then
                Return True 'find PriceListNo or not find
            Else
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of deleted header rows, or 0 after an error because the Catch resets
    ''' recordAffect. Deletes log with the 1 in the fourth flag position.
    ''' </summary>
    Public Function DeletePriceListByPriceNo(ByVal iPriceListNo As String) As Short
        Try
            cmdText = "DELETE FROM GroupPrice"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from price list!" & vbCrLf & ex.Message, "DeletePriceListByPriceNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try

        Return recordAffect
    End Function

#Region "GetPriceListDesc"
    ''' <summary>
    ''' outVar starts empty, so a query that throws returns an empty string after the message. What
    ''' comes back for an unknown number depends on Execute_Scalar_String.
    ''' </summary>
    Public Function GetPriceListDesc(ByVal iPriceListNo As String) As String
        Dim outVar As String = ""

        Try
            cmdText = "SELECT PriceListDesc FROM GroupPrice"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)

            outVar = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read price list data!" & vbCrLf & ex.Message, "GetPriceListDesc", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return outVar
    End Function
    ' **** End GetPriceListDesc ****

    Public Function GetUnitFactor_by_UnitCode(ByVal iItemCode As String, ByVal iUnitCode As String) As Integer
        Dim outVar As Integer = 0

        Try
            cmdText = "SELECT UnitFactor FROM UnitOfItem WHERE ItemCode = " & CSQ(iItemCode) & " AND UnitCode =" & CSQ(iUnitCode)

            outVar = Execute_Scalar_Integer()

        Catch ex As Exception
            MessageBox.Show("Could not read price list data!" & vbCrLf & ex.Message, "GetPriceListDesc", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return outVar
    End Function

#End Region

#Region "GetPriceListAll"
    Public Function GetPriceListAll() As DataSet
        Dim ds As New DataSet
        Try
            ' With Option Compare Text this test also matches "mysql odbc". MySQL gets CONCAT and
            ' other drivers get +, so list "PL01" described as "Retail" shows as "PL01  Retail",
            ' with two spaces between.
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                cmdText = " SELECT PriceListNo, CONCAT(PriceListNo,'  ',PriceListDesc) AS PriceListDesc"
            Else
                cmdText = " SELECT PriceListNo, (PriceListNo+'  '+PriceListDesc) AS PriceListDesc"
            End If

            cmdText &= " FROM GroupPrice"
            ' Only lists whose Approved is exactly 1 are offered. IsApproved, by contrast, accepts
            ' any nonzero value.
            cmdText &= " WHERE Approved = 1"
            cmdText &= " ORDER BY PriceListNo"
            Fill_DataSet(ds, "PriceList")

        Catch ex As Exception
            MessageBox.Show("Could not read price list data!" & vbCrLf & ex.Message, "GetPriceListAll", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function
    ' **** End GetPriceListAll ****
#End Region
#Region "GetPriceListByPriceNo"
    ''' <summary>
    ''' Unlike GetPriceListAll, this does not filter on Approved. It returns the header as stored,
    ''' in a new DataSet table named PriceList.
    ''' </summary>
    Public Function GetPriceListByPriceNo(ByVal iPriceListNo As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT PriceListNo, PriceListDesc"
            cmdText &= " FROM GroupPrice"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)

            Fill_DataSet(ds, "PriceList")
        Catch ex As Exception
            MessageBox.Show("Could not read price list data!" & vbCrLf & ex.Message, "GetPriceListByPriceNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function
    ' **** End GetPriceListByPriceNo ****
#End Region

    ''' <summary>
    ''' Counts header rows with the number. An exception returns False with no message, so a failed
    ''' query looks the same as a missing list.
    ''' </summary>
    Friend Function Exist_PriceList(ByVal xPriceListNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(PriceListNo) FROM GroupPrice WHERE PriceListNo = " & CSQ(xPriceListNo)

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
    ''' <summary>
    ''' All three key parts must match, so the same item under another unit does not count as
    ''' existing.
    ''' </summary>
    Friend Function Exist_PriceListItem(ByVal xPriceListNo As String, ByVal xItemCode As String, ByVal xUnitCode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(ItemCode) FROM GroupPriceList WHERE PriceListNo = " & CSQ(xPriceListNo) & " AND ItemCode = " & CSQ(xItemCode) & " AND UnitCode = " & CSQ(xUnitCode)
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
    ''' <summary>
    ''' True when the item has a row in the list whose UnitFactor is exactly 1. A list holding the
    ''' item only at factor 12 returns False.
    ''' </summary>
    Friend Function Exist_PriceListItem_UnitFactor_1(ByVal xPriceListNo As String, ByVal xItemCode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(ItemCode) FROM GroupPriceList WHERE PriceListNo = " & CSQ(xPriceListNo) & " AND ItemCode = " & CSQ(xItemCode) & " AND UnitFactor = 1"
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

#Region "PriceListItem"
    ' **** Add New Price List Item ****
    Public Function AddPriceListItem(ByVal record As PriceListItemType) As Short
        Try

            ' The text fields go through CSQ. The three numeric fields are added below in their
            ' invariant form.
            cmdText = " INSERT INTO GroupPriceList(PriceListNo, ItemCode, UnitCode, UnitFactor, UnitPrice, UnitVat)"
            cmdText &= " VALUES("
            cmdText &= CSQ(record.PriceListNo)
            cmdText &= "," & CSQ(record.ItemCode)
            cmdText &= "," & CSQ(record.UnitCode)
            ' The Double values are turned into text with the invariant culture, so a period is
            ' always the decimal separator and 12.5 stays one value in the list.
            cmdText &= "," & record.UnitFactor.ToString(Globalization.CultureInfo.InvariantCulture)
            cmdText &= "," & record.UnitPrice.ToString(Globalization.CultureInfo.InvariantCulture)
            cmdText &= "," & record.UnitVat.ToString(Globalization.CultureInfo.InvariantCulture)
            cmdText &= ")"

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                ' The log entry is written only when the insert reported a row. If an error
                ' occurs, the method returns whatever recordAffect held, since the Catch does not
                ' set it.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not add new record to price list item!" & vbCrLf & ex.Message, "AddPriceListItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ' **** End Add New Price List Item ****

    ' **** Edid Unit ****
    Public Function EditPriceListItem(ByVal record As PriceListItemType) As Short
        Try

            ' Same statement as EditPriceListItem_Import, but it writes no log entry and shows
            ' failures in a message box. UnitVat is not changed.
            cmdText = "UPDATE GroupPriceList SET"
            cmdText &= " UnitFactor = " & record.UnitFactor
            cmdText &= ",UnitPrice = " & record.UnitPrice
            cmdText &= " WHERE PriceListNo = " & CSQ(record.PriceListNo)
            cmdText &= " AND ItemCode = " & CSQ(record.ItemCode)
            cmdText &= " AND UnitCode = " & CSQ(record.UnitCode)

            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to price list item!" & vbCrLf & ex.Message, "EditPriceListItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ' **** End Edid Unit ****

#Region "DeletePriceListItemByPriceNo"
    ''' <summary>
    ''' Removes all item rows of the list and logs with the 1 in the fourth flag position, the same
    ''' as the header delete.
    ''' </summary>
    Public Function DeletePriceListItemByPriceNo(ByVal iPriceListNo As String) As Short
        Try

            cmdText = "DELETE FROM GroupPriceList"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from price list item!" & vbCrLf & ex.Message, "DeletePriceListItemByPriceNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ' **** End DeletePriceListItemByPriceNo ****
#End Region
#Region "DeletePriceListItemByPriceNoByItem"
    ''' <summary>
    ''' Removes every unit row of one item in the list. Unlike DeletePriceListItemByPriceNo, this
    ''' writes no log entry.
    ''' </summary>
    Public Function DeletePriceListItemByPriceNoByItem(ByVal iPriceListNo As String, ByVal iItemCode As String) As Short
        Try

            cmdText = "DELETE FROM GroupPriceList"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)
            cmdText &= " AND ItemCode = " & CSQ(iItemCode)

            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not delete record from price list item!" & vbCrLf & ex.Message, "DeletePriceListItemByPriceNoByItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ' **** End DeletePriceListItemByPriceNoByItem ****
#End Region
#Region "GetPriceListItemByPriceNo"
    Public Function GetPriceListItemByPriceNo(ByVal iPriceListNo As String) As DataSet
        Dim ds As New DataSet
        Try
            ' Reads Price, the three DiscLevel columns and DiscBaht, ordered by ItemCode, into a
            ' new DataSet table named PriceListItem. That new DataSet is returned even after an
            ' error.
            cmdText = "SELECT PriceListNo, ItemCode, Price, DiscLevel1, DiscLevel2, DiscLevel3, DiscBaht"
            cmdText &= " FROM GroupPriceList"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)
            cmdText &= " ORDER BY ItemCode"

            Fill_DataSet(ds, "PriceListItem")
        Catch ex As Exception
            MessageBox.Show("Could not read price list item data!" & vbCrLf & ex.Message, "GetPriceListItemByPriceNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function
    ' **** End GetPriceListItemByPriceNo ****
#End Region
#Region "GetPriceListItemByPriceNoByItem"
    Public Function GetPriceListItemByPriceNoByItem(ByVal iPriceListNo As String, ByVal iItemCode As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT PriceListNo, ItemCode, Price, DiscLevel1, DiscLevel2, DiscLevel3, DiscBaht"
            cmdText &= " FROM GroupPriceList"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)
            cmdText &= " AND ItemCode = " & CSQ(iItemCode)

            ' One item in one list, so no ORDER BY is applied. Every unit row of the item can
            ' still come back.
            Fill_DataSet(ds, "PriceListItem")
        Catch ex As Exception
            MessageBox.Show("Could not read price list item data!" & vbCrLf & ex.Message, "GetPriceListItemByPriceNoByItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function
    ' **** End GetPriceListItemByPriceNoByItem ****
#End Region
#Region "GetPriceListItemInfoByPriceNo"
    Public Function GetPriceListItemInfoByPriceNo(ByVal iPriceListNo As String) As DataSet
        Dim ds As New DataSet
        Try
            ' Joins Item to add ItemDesc, PackSize and the item's own Price, renamed StdPrice. The
            ' INNER JOIN drops any list row whose ItemCode has no Item row.
            cmdText = "SELECT p.PriceListNo, p.ItemCode, p.Price, p.DiscLevel1, p.DiscLevel2, p.DiscLevel3, p.DiscBaht, i.ItemDesc, i.PackSize, (i.Price) as StdPrice"
            cmdText &= " FROM GroupPriceList p"
            cmdText &= " INNER JOIN Item i ON p.ItemCode = i.ItemCode"
            cmdText &= " WHERE p.PriceListNo = " & CSQ(iPriceListNo)
            cmdText &= " ORDER BY p.ItemCode"

            Fill_DataSet(ds, "PriceListItem")
        Catch ex As Exception
            MessageBox.Show("Could not read price list item data!" & vbCrLf & ex.Message, "GetPriceListItemInfoByPriceNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function
    ' **** End GetPriceListItemInfoByPriceNo ****
#End Region
#Region "GetPriceListItemInfoByPriceNoByItem"
    Public Function GetPriceListItemInfoByPriceNoByItem(ByVal iPriceListNo As String, ByVal iItemCode As String) As DataSet
        Dim ds As New DataSet
        Try
            ' The same join as GetPriceListItemInfoByPriceNo, narrowed to one item and left
            ' unordered.
            cmdText = "SELECT p.PriceListNo, p.ItemCode, p.Price, p.DiscLevel1, p.DiscLevel2, p.DiscLevel3, p.DiscBaht, i.ItemDesc, i.PackSize, (i.Price) as StdPrice"
            cmdText &= " FROM GroupPriceList p"
            cmdText &= " INNER JOIN Item i ON p.ItemCode = i.ItemCode"
            cmdText &= " WHERE p.PriceListNo = " & CSQ(iPriceListNo)
            cmdText &= " AND p.ItemCode = " & CSQ(iItemCode)

            Fill_DataSet(ds, "PriceListItem")
        Catch ex As Exception
            MessageBox.Show("Could not read price list item data!" & vbCrLf & ex.Message, "GetPriceListItemInfoByPriceNoByItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function
    ' **** End GetPriceListItemInfoByPriceNoByItem ****
#End Region
#End Region

    Public Function IsExistGroupPriceList(ByVal iPriceListNo As String) As Boolean
        Dim scaRe As Short = 0
        Try

            ' Counts header rows with the number. An exception leaves scaRe at 0, so the method
            ' returns False after the message.
            cmdText = " SELECT COUNT(*) "
            cmdText &= " FROM GroupPrice"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)

            scaRe = Me.Execute_Scalar_Integer()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsExistGroupPriceList")
        End Try

        If scaRe > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsApproved(ByVal iPriceListNo As String) As Boolean
        ' Any nonzero Approved value counts as approved. For example, 2 returns True, although
        ' GetPriceListAll lists only rows where Approved is 1.
        Dim scaRe As Short = 0 '0:False , <>0:True
        Try
            cmdText = " SELECT Approved "
            cmdText &= " FROM GroupPrice"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)

            scaRe = Me.Execute_Scalar_Integer()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsExistGroupPriceList")
        End Try

        If scaRe <> 0 Then
            Return True
        Else
            Return False
        End If
    End Function
#Region "GetPriceList"
    Public Function GetGroupPrice(ByVal iPriceListNo As String) As PriceListType
        Dim outVar As New PriceListType
        Try
            cmdText = " SELECT PriceListNo, PriceListDesc"
            cmdText &= " FROM GroupPrice"
            cmdText &= " WHERE PriceListNo = " & CSQ(iPriceListNo)

            ' Execute_Reader must run first so that Odbc_Dr holds this query's rows before Read is
            ' called.
            Execute_Reader()

            ' Only the ODBC connection type is read. For any other type the structure comes back
            ' with IsRecord False and an empty description.
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If Odbc_Dr.Read Then
                        outVar.IsRecord = True
                        ' PriceListNo is copied from the argument in both branches, not read from
                        ' the row, so the caller always gets back the number it passed.
                        outVar.PriceListNo = iPriceListNo
                        outVar.PriceListDesc = Convert.ToString(Odbc_Dr("PriceListDesc"))
                    Else
                        outVar.IsRecord = False
                        outVar.PriceListNo = iPriceListNo
                    End If
                    ' The reader is closed in this branch after one Read. Only the first matching
                    ' row is used.
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetGroupPrice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return outVar
    End Function

    Public Function SelectPriceListItemAll(ByVal dsDetail As DataSet, ByVal iPriceListNo As String) As DataSet
        Try
            ' Fills the caller's DataSet under PriceListItem and returns that same object. The
            ' INNER JOINs drop rows whose item or unit is missing, and ordering by ItemCode then
            ' UnitCode keeps each item's units together.
            cmdText = " SELECT G.PriceListNo, G.ItemCode, G.UnitCode, G.UnitFactor, G.UnitPrice"
            cmdText &= " ,Item.ItemDesc"
            cmdText &= " ,Unit.UnitName"

            cmdText &= " FROM GroupPriceList G"
            cmdText &= " INNER JOIN Item ON G.ItemCode = Item.ItemCode"
            cmdText &= " INNER JOIN Unit ON G.UnitCode = Unit.UnitCode"
            cmdText &= " WHERE G.PriceListNo = " & CSQ(iPriceListNo)
            cmdText &= " ORDER BY G.ItemCode,G.UnitCode"

            Fill_DataSet(dsDetail, "PriceListItem")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SelectPriceListItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsDetail
    End Function
    Public Function SelectPriceListItem(ByVal dsDetail As DataSet, ByVal iPriceListNo As String) As DataSet
        Try
            ' DISTINCT covers ItemCode, ItemDesc and UnitVat together. An item whose unit rows
            ' carry two different UnitVat values therefore appears twice, for example once with 7
            ' and once with 0.
            cmdText = " SELECT DISTINCT(G.ItemCode)"
            cmdText &= " ,Item.ItemDesc, G.UnitVat"
            cmdText &= " FROM GroupPriceList G"
            cmdText &= " INNER JOIN Item ON G.ItemCode = Item.ItemCode"
            cmdText &= " WHERE G.PriceListNo = " & CSQ(iPriceListNo)
            cmdText &= " ORDER BY G.ItemCode"

            Fill_DataSet(dsDetail, "PriceListItem")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SelectPriceListItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsDetail
    End Function

    Public Function SelectPriceListUnit(ByVal dsUnit As DataSet, ByVal iPriceListNo As String) As DataSet
        Try
            ' Covers every item in the list in one table. Ordering by UnitFactor alone interleaves
            ' items, so all factor-1 rows come before any factor-12 row. StandardPrice comes from
            ' UnitOfItem, and unit rows with no UnitOfItem match are dropped.
            cmdText = _
                " SELECT G.ItemCode, G.UnitCode, G.UnitFactor, G.UnitPrice, G.UnitVat" _
                    & " ,Unit.UnitName,UI.UnitPrice AS StandardPrice" _
                    & " FROM GroupPriceList G" _
                    & " INNER JOIN Unit ON G.UnitCode = Unit.UnitCode" _
                    & " INNER JOIN UnitOfItem UI ON G.ItemCode = UI.ItemCode AND G.UnitCode = UI.UnitCode" _
                    & " WHERE G.PriceListNo = " & CSQ(iPriceListNo) _
                    & " ORDER BY G.UnitFactor"

            Fill_DataSet(dsUnit, "PriceListUnit")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SelectPriceListUnit", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsUnit
    End Function
    Public Function SelectPriceListUnit(ByVal dsUnit As DataSet, ByVal iPriceListNo As String, ByVal iItemCode As String) As DataSet
        Try
            ' One item only, ordered by factor, without the StandardPrice column. It fills the
            ' same PriceListUnit table name as the other overload.
            cmdText = " SELECT G.UnitCode, G.UnitFactor, G.UnitPrice"
            cmdText &= " ,Unit.UnitName"
            cmdText &= " FROM GroupPriceList G"
            cmdText &= " INNER JOIN Unit ON G.UnitCode = Unit.UnitCode"

            cmdText &= " WHERE G.PriceListNo = " & CSQ(iPriceListNo)
            cmdText &= " AND G.ItemCode = " & CSQ(iItemCode)
            cmdText &= " ORDER BY G.UnitFactor"

            Fill_DataSet(dsUnit, "PriceListUnit")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SelectPriceListUnit", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsUnit
    End Function

#Region "Approved"
    Friend Function Lookup_PriceList(ByRef dsData As DataSet) As DataSet
        Try
            ' Lists every header, approved or not, with both flags, ordered by number. The rows go
            ' into the caller's DataSet under the table name GroupPrice.
            cmdText = " SELECT PriceListNo,PriceListDesc,Approved,PriceRequest FROM GroupPrice ORDER BY PriceListNo"
            Fill_DataSet(dsData, "GroupPrice")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Lookup_PriceList", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    Friend Function Get_Approved(ByVal iPriceListNo As String) As Boolean
        Try
            cmdText = " SELECT Approved FROM GroupPrice WHERE PriceListNo = " & CSQ(iPriceListNo)

            ' The scalar passes through CV.Bit and is then compared with 0. A missing row or an
            ' error returns False.
            recordAffect = CV.Bit(Execute_Scalar_Integer())
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    Friend Function Approved_GroupPriceList(ByVal iPriceListNo As String) As Boolean
        Try
            ' The "AND Approved = 0" makes approval a one-time change. A second call matches no
            ' row and returns False without logging.
            cmdText = " UPDATE GroupPrice SET Approved = 1 WHERE PriceListNo = " & CSQ(iPriceListNo) & " AND Approved = 0"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                ' The approval entry carries 1 in both the third and fifth flag positions, unlike
                ' a plain edit, which sets only the third.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 1)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Approved_GroupPriceList", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
#End Region
#Region "PriceListNo"
    Friend Function Get_PriceListNo(ByVal xPriceListNo As String) As String
        Dim outVar As String = ""
        Try
            ' Returns the stored number for the given one, or an empty string if the query throws.
            ' No message is shown.
            cmdText = " SELECT PriceListNo FROM GroupPrice WHERE PriceListNo = " & CSQ(xPriceListNo)

            outVar = Execute_Scalar_String()
        Catch
            outVar = ""
        End Try
        Return outVar
    End Function

    Friend Function Get_PriceListDesc(ByVal xPriceListNo As String) As String
        Dim outVar As String = ""
        Try
            ' Reads the same column as GetPriceListDesc, but any error is swallowed and yields an
            ' empty string with no message box.
            cmdText = " SELECT PriceListDesc FROM GroupPrice WHERE PriceListNo = " & CSQ(xPriceListNo)

            outVar = Execute_Scalar_String()
        Catch
            outVar = ""
        End Try
        Return outVar
    End Function
#End Region
#Region "PriceRequest"
    Friend Function Get_PriceRequest(ByVal xPriceListNo As String) As Boolean
        Try
            ' Works like Get_Approved but reads the PriceRequest column. An error returns False.
            cmdText = " SELECT PriceRequest FROM GroupPrice WHERE PriceListNo = " & CSQ(xPriceListNo)

            recordAffect = CV.Bit(Execute_Scalar_Integer())
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Used"
    Friend Function Exist_Use_By_Promotion(ByVal xPriceListNo As String) As Boolean
        Try
            ' A list counts as used by a promotion when a PromStep row of type 'PPL' stores the
            ' list number in FreeItemCode1. An error returns False.
            cmdText = " SELECT COUNT(FreeItemCode1) FROM PromStep WHERE PromType = 'PPL' AND FreeItemCode1 = " & CSQ(xPriceListNo)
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
    Friend Function Exist_Use_By_Customer(ByVal xPriceListNo As String) As Boolean
        Try
            ' Counts customers whose PriceListNo names this list. An error returns False, so a
            ' failed check reads as unused.
            cmdText = " SELECT COUNT(CustNo) FROM Customer WHERE PriceListNo = " & CSQ(xPriceListNo)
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


#End Region
#End Region
End Class
