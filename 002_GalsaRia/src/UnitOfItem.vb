' Reads and writes the UnitOfItem table, where each row ties an item code and a unit code to a
' factor, a price and a cost, usually joined to Unit to get the unit's name. Every method first
' builds its SQL in the inherited cmdText and then calls one inherited executor (Execute_NonQuery,
' a scalar reader, Execute_Reader or a fill helper). That makes cmdText, recordAffect and Odbc_Dr
' shared state that each call overwrites, and it must be set in that order. Methods ending in
' _Import record exceptions in the ERR property, while most others show an error dialog. Inserts
' through AddUnit and Insert_UnitOfItem, and item-wide deletes, are also written to the LANRERO
' log.
Option Compare Text
Option Explicit On

Imports System.Data.Odbc

Public Class UnitOfItem
    Inherits Database

    ''' <summary>
    ''' Holds the last error text set by the _Import methods. Nothing in this class ever clears it,
    ''' so a caller that reads it after a batch should reset it before the batch starts.
    ''' </summary>
    Private _ERR As String
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal value As String)
            _ERR = value
        End Set
    End Property


    ''' <summary>
    ''' One UnitOfItem row in memory. The record readers set IsRecord to tell a found row from a
    ''' miss. UnitFactor is a Single, so the Double values read back into it are narrowed on
    ''' assignment.
    ''' </summary>
    Structure UnitOfItemType
        Dim IsRecord As Boolean
        Dim ItemCode As String
        Dim UnitCode As String
        Dim UnitName As String
        Dim UnitFactor As Single
        Dim UnitPrice As Double
        Dim UnitCost As Double
        Friend CompanyID As String
        Friend UnitStatus As String
        Friend Approved As Int16
        Friend Barcode As String
    End Structure

    ''' <summary>
    ''' Inserts only the five core columns; Barcode and UnitStatus are not written. Numbers are
    ''' formatted with the invariant culture, so the SQL always uses a period as decimal separator:
    ''' a factor of 0.5 is written as 0.5 even under a culture that displays 0,5. Returns the
    ''' affected row count, 0 after an exception, and logs the statement only when a row was added.
    ''' </summary>
    Public Function AddUnit(ByVal record As UnitOfItemType) As Int16
        Try
            cmdText = " INSERT INTO UnitOfItem(ItemCode, UnitCode, UnitFactor, UnitPrice, UnitCost)"
            cmdText &= " VALUES("
            cmdText &= CSQ(record.ItemCode)
            cmdText &= "," & CSQ(record.UnitCode)
            cmdText &= ", " & record.UnitFactor.ToString(System.Globalization.CultureInfo.InvariantCulture)
            cmdText &= ", " & record.UnitPrice.ToString(System.Globalization.CultureInfo.InvariantCulture)
            cmdText &= ", " & record.UnitCost.ToString(System.Globalization.CultureInfo.InvariantCulture)
            cmdText &= ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
        Catch ex As Exception
            recordAffect = 0
            MessageBox.Show("Could not add new record to UnitOfItem table!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect

    End Function
    ''' <summary>
    ''' Insert used by imports that also writes Barcode and UnitStatus and writes no log entry. It
    ''' returns True only when a row was affected; on zero rows it copies the inherited _ERR_MSG
    ''' into ERR so the caller can report why.
    ''' </summary>
    Public Function AddUnit_Import(ByVal record As UnitOfItemType) As Boolean
        Try
            cmdText = " INSERT INTO UnitOfItem(ItemCode, UnitCode, UnitFactor, UnitPrice, UnitCost, Barcode, UnitStatus)"
            cmdText &= " VALUES("
            cmdText &= CSQ(record.ItemCode)
            cmdText &= "," & CSQ(record.UnitCode)
            cmdText &= ", " & record.UnitFactor
            cmdText &= ", " & record.UnitPrice
            cmdText &= ", " & record.UnitCost
            cmdText &= ", " & CSQ(record.Barcode)
            cmdText &= ", " & CSQ(record.UnitStatus)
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
    ''' Updates only factor, price and cost of the row keyed by ItemCode and UnitCode; the key
    ''' columns themselves are never changed. After an exception recordAffect is not reassigned
    ''' here, so the returned count is whatever the shared field last held.
    ''' </summary>
    Public Function EditUnit(ByVal record As UnitOfItemType) As Int16

        Try
            cmdText = "UPDATE UnitOfItem SET"
            cmdText &= " UnitFactor = " & record.UnitFactor
            cmdText &= ", UnitPrice = " & record.UnitPrice
            cmdText &= ", UnitCost = " & record.UnitCost
            cmdText &= " WHERE ItemCode = " & CSQ(record.ItemCode)
            cmdText &= " AND UnitCode = " & CSQ(record.UnitCode)
            recordAffect = Execute_NonQuery()

        Catch ex As Exception
            MessageBox.Show("Could not edit record to UnitOfItem table!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ''' <summary>
    ''' Same update plus Barcode and UnitStatus. False means either that no row matched the key or
    ''' that an exception occurred, and only the exception case fills ERR.
    ''' </summary>
    Public Function EditUnit_Import(ByVal record As UnitOfItemType) As Boolean

        Try
            cmdText = " UPDATE UnitOfItem SET"
            cmdText &= " UnitFactor = " & record.UnitFactor
            cmdText &= ", UnitPrice = " & record.UnitPrice
            cmdText &= ", UnitCost = " & record.UnitCost
            cmdText &= ", Barcode = " & CSQ(record.Barcode)
            cmdText &= ", UnitStatus = " & CSQ(record.UnitStatus)
            cmdText &= " WHERE ItemCode = " & CSQ(record.ItemCode)
            cmdText &= " AND UnitCode = " & CSQ(record.UnitCode)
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
    ''' Removes one unit of an item. It returns True whenever the statement ran without an
    ''' exception, even when no row matched, so the result cannot be used to test existence;
    ''' Exist_UnitOfItem does that.
    ''' </summary>
    Public Function DeleteUnit_Import(ByVal iItemCode As String, ByVal iUnitCode As String) As Boolean

        Try
            cmdText = "DELETE FROM UnitOfItem"
            cmdText &= " WHERE ItemCode = " & CSQ(iItemCode)
            cmdText &= " AND UnitCode = " & CSQ(iUnitCode)
            recordAffect = Execute_NonQuery()
            Return True
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes every unit row of the item. For example, an item with units of factor 1, 12 and 24
    ''' loses all three rows and the return value is 3. The log entry is written only when at least
    ''' one row went.
    ''' </summary>
    Public Function DeleteUnit(ByVal iItemCode As String) As Int16

        Try
            cmdText = "DELETE FROM UnitOfItem"
            cmdText &= " WHERE ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)

            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of UnitOfItem table!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect

    End Function

    ''' <summary>
    ''' Removes a single unit row. Unlike the one-argument overload, it writes no log entry.
    ''' </summary>
    Public Function DeleteUnit(ByVal iItemCode As String, ByVal iUnitCode As String) As Int16

        Try
            cmdText = "DELETE FROM UnitOfItem"
            cmdText &= " WHERE ItemCode = " & CSQ(iItemCode)
            cmdText &= " AND UnitCode = " & CSQ(iUnitCode)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of UnitOfItem table!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect

    End Function

    ''' <summary>
    ''' Lists all units of all items without joining Unit, so rows whose UnitCode has no Unit entry
    ''' are still included. Returns Nothing after an error, so callers must check before using the
    ''' DataSet.
    ''' </summary>
    Public Function GetUnitOfItem() As DataSet

        Try
            cmdText = "SELECT ItemCode, UnitCode, UnitFactor, UnitPrice, UnitCost"
            cmdText &= " FROM UnitOfITem"
            cmdText &= " ORDER BY ItemCode, UnitCode"
            Dim dsUnit As New DataSet
            Fill_DataSet(dsUnit, "UnitOfItem")
            Return dsUnit
        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Units of one item with their names, largest factor first. The INNER JOIN drops any unit
    ''' whose code has no Unit row.
    ''' </summary>
    Public Function GetUnitOfItem(ByVal iItemCode As String) As DataSet

        Try
            cmdText = "SELECT ui.ItemCode, ui.UnitCode, ui.UnitFactor, ui.UnitPrice, ui.UnitCost, u.UnitName " _
                & " FROM UnitOfITem ui INNER JOIN Unit u ON ui.UnitCode = u.UnitCode" _
                & " WHERE ui.ItemCode = " & CSQ(iItemCode) _
                & " ORDER BY ui.UnitFactor DESC"
            Dim dsUnit As New DataSet
            Fill_DataSet(dsUnit, "UnitOfItem")
            Return dsUnit

        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns at most the rows for one item-unit pair plus UnitName. An empty table, not Nothing,
    ''' means the pair is absent or its unit has no Unit row.
    ''' </summary>
    Public Function GetUnitOfItem(ByVal iItemCode As String, ByVal iUnitCode As String) As DataSet

        Try
            cmdText = "SELECT ui.ItemCode, ui.UnitCode, ui.UnitFactor, ui.UnitPrice, ui.UnitCost " _
                & ",Unit.UnitName" _
                & " FROM UnitOfITem ui" _
                & " INNER JOIN Unit ON ui.UnitCode = Unit.UnitCode" _
                & " WHERE ui.ItemCode = " & CSQ(iItemCode) _
                & " AND ui.UnitCode = " & CSQ(iUnitCode)
            Dim dsUnit As New DataSet
            Fill_DataSet(dsUnit, "UnitOfItem")
            Return dsUnit

        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function
    'Lấy UnitCode
    Public Function GetUnitOfItemByUnitFactor(ByVal iItemCode As String, ByVal iUnitFactor As Double) As DataSet

        ' Lists the item's units whose factor does not exceed iUnitFactor, biggest first, so the
        ' first row is the largest unit that fits. For example, with factors 1, 12 and 24 and
        ' iUnitFactor 20, the rows come back as 12 then 1.
        Try
            cmdText = "SELECT ui.ItemCode, ui.UnitCode, ui.UnitFactor, ui.UnitPrice, ui.UnitCost, u.UnitName" _
                & " FROM UnitOfITem ui INNER JOIN Unit u ON ui.UnitCode = u.UnitCode" _
                & " WHERE ui.ItemCode = " & CSQ(iItemCode) _
                & " AND ui.UnitFactor <= " & iUnitFactor _
                & " ORDER BY ui.UnitFactor DESC"
            Dim dsUnit As New DataSet
            Fill_DataSet(dsUnit, "UnitOfItem")
            Return dsUnit

        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lighter lookup with only code, factor and name. RTRIM on the column and Trim on the argument
    ''' let a code stored with trailing blanks match one passed without them. Ties on factor are
    ''' ordered by UnitCode, so the list order is stable.
    ''' </summary>
    Public Function GetUnit(ByVal iItemCode As String) As DataSet

        Try
            cmdText = " SELECT UI.UnitCode,UI.UnitFactor"
            cmdText &= " ,U.UnitName"
            cmdText &= " FROM UnitOfItem UI"
            cmdText &= " INNER JOIN Unit U ON UI.UnitCode = U.UnitCode"
            cmdText &= " WHERE RTRIM(UI.ItemCode) = " & CSQ(iItemCode.Trim)
            cmdText &= " ORDER BY UI.UnitFactor DESC,UI.UnitCode"
            Dim dsUnit As New DataSet
            Fill_DataSet(dsUnit, "UnitOfItem")
            Return dsUnit

        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Picks the unit code with the largest factor not exceeding iUnitFactor, because the
    ''' descending order puts that row first for the scalar read. With factors 1, 12 and 24 and
    ''' iUnitFactor 12, the rows are 12 then 1, so the code of the 12 unit comes back. An empty
    ''' string is returned after an error.
    ''' </summary>
    Friend Function Get_UnitCode(ByVal iItemCode As String, ByVal iUnitFactor As Single) As String

        Dim result As String = ""
        Try
            cmdText = " SELECT UnitCode FROM UnitOfItem" _
                & " WHERE ItemCode = " & CSQ(iItemCode) _
                & " AND UnitFactor <= " & CSQ(iUnitFactor) _
                & " ORDER BY UnitFactor DESC"
            result = Execute_Scalar_String()
            Return result
        Catch ex As Exception
            MessageBox.Show("Could not read Unit data!" & vbCrLf & ex.Message, "Get_UnitCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Looks up the display name of one unit, but only when that unit is attached to the item; if
    ''' the pair is not in UnitOfItem, the join yields no row. Returns an empty string after an
    ''' error.
    ''' </summary>
    Friend Function Get_UnitName(ByVal iItemCode As String, ByVal iUnitCode As String) As String

        Dim result As String = ""
        Try
            cmdText = " SELECT Unit.UnitName"
            cmdText &= " FROM UnitOfItem UI"
            cmdText &= " INNER JOIN Unit ON UI.UnitCode = Unit.UnitCode"
            cmdText &= " WHERE UI.ItemCode = " & CSQ(iItemCode)
            cmdText &= " AND Unit.UnitCode = " & CSQ(iUnitCode)
            result = Execute_Scalar_String()
            Return result
        Catch ex As Exception
            MessageBox.Show("Could not read Unit data!" & vbCrLf & ex.Message, "Get_UnitName", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the factor through the Integer scalar helper, 0 when the read fails.
    ''' Get_UnitFactor_Import reads the same column as a Single.
    ''' </summary>
    Function GetUnitFactor(ByVal iItemCode As String, ByVal iUnitCode As String) As Integer

        Dim result As Integer = 0
        Try
            cmdText = " SELECT UnitFactor FROM UnitOfItem WHERE ItemCode = " & CSQ(iItemCode) _
                & " AND UnitCode = " & CSQ(iUnitCode)
            result = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Looks for the item's unit whose factor is exactly 1. On an exception it returns the empty
    ''' string and stores the message in ERR.
    ''' </summary>
    Public Function Get_UnitCode_Smallest_Import(ByVal xItemCode As String) As String

        Dim result As String = ""

        Try
            cmdText = " SELECT UnitCode FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) _
                & " AND UnitFactor = 1"
            result = Execute_Scalar_String()
            Return result
        Catch ex As Exception
            _ERR = ex.Message
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Reads the factor through the Double scalar helper and narrows it to Single. After an
    ''' exception the result stays 0 and ERR holds the message.
    ''' </summary>
    Public Function Get_UnitFactor_Import(ByVal iItemCode As String, ByVal iUnitCode As String) As Single

        Dim result As Single = 0
        Try
            cmdText = " SELECT UnitFactor FROM UnitOfItem WHERE ItemCode = " & CSQ(iItemCode) _
                & " AND UnitCode = " & CSQ(iUnitCode)
            result = Execute_Scalar_Double()
        Catch ex As Exception
            _ERR = ex.Message
        End Try
        Return result

    End Function
    ''' <summary>
    ''' Import counterpart of GetUnitPrice. It returns the price narrowed to Single, while
    ''' GetUnitPrice keeps it as Double.
    ''' </summary>
    Public Function Get_UnitPrice_Import(ByVal iItemCode As String, ByVal iUnitCode As String) As Single

        Dim result As Single = 0
        Try
            cmdText = " SELECT UnitPrice FROM UnitOfItem WHERE ItemCode = " & CSQ(iItemCode) _
                & " AND UnitCode = " & CSQ(iUnitCode)
            result = Execute_Scalar_Double()
        Catch ex As Exception
            _ERR = ex.Message
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Price of one unit of the item as a Double; 0 is returned after an error.
    ''' </summary>
    Public Function GetUnitPrice(ByVal iItemCode As String, ByVal iUnitCode As String) As Double

        Dim result As Double = 0
        Try
            cmdText = "SELECT UnitPrice FROM UnitOfItem" _
            & " WHERE ItemCode = " & CSQ(iItemCode) _
            & " AND UnitCode = " & CSQ(iUnitCode)
            result = Execute_Scalar_Double()
        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Returns every unit row whose factor equals the item's maximum, which the subquery finds.
    ''' Factors 1, 12 and 24 give the single row with 24, while two units both at 24 would both be
    ''' returned. The DataTable and the fill both use the name BiggestUnit.
    ''' </summary>
    Public Function GetBiggestUnit(ByVal iItemCode As String) As DataTable

        Try
            cmdText = "SELECT ui.UnitCode, ui.UnitFactor, ui.UnitCost, ui.UnitPrice, u.UnitName" _
            & " FROM UnitOfItem ui INNER JOIN Unit u ON (ui.UnitCode = u.UnitCode)" _
            & " WHERE ui.ItemCode = " & CSQ(iItemCode) _
            & " AND ui.UnitFactor = (SELECT Max(UnitFactor)As MaxUnitFactor" _
                & " FROM UnitOfItem WHERE ItemCode = " & CSQ(iItemCode) & ")"
            Dim dt As New DataTable("BiggestUnit")
            Fill_DataTable(dt, "BiggestUnit")
            Return dt
        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only the maximum factor, without the unit; 0 after an error.
    ''' </summary>
    Public Function GetBiggestUnitFactor(ByVal iItemCode As String) As Single

        Dim result As Single = 0
        Try
            cmdText = "SELECT Max(UnitFactor)As MaxUnitFactor" _
                & " FROM UnitOfItem WHERE ItemCode = " & CSQ(iItemCode)
            result = Execute_Scalar_Double()
        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result

    End Function

    'Lay ten don vi nho nhat thay the cho ten mat hang de hien thi
    Public Function GetSmallestUnit_UnitName(ByVal iItemCode As String) As String
        ' Ascending factor order puts the smallest unit first, so the scalar read takes its name.
        ' Returns an empty string after an error.
        Dim result As String = ""
        Try
            cmdText = "select u.UnitName from unit u" _
            & " INNER JOIN UnitOfItem ui ON u.UnitCode = ui.UnitCode" _
            & " WHERE ui.ItemCode = " & CSQ(iItemCode) _
            & " ORDER BY ui.UnitFactor"
            result = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet under the table name UnitOfItem and hands back the same instance,
    ''' so the caller can hold other tables in it too. On error the DataSet is returned without the
    ''' fill.
    ''' </summary>
    Public Function SelectUnitOfItem(ByVal dsUnit As DataSet, ByVal iItemCode As String) As DataSet
        Try
            cmdText = "SELECT ui.ItemCode, ui.UnitCode, ui.UnitFactor, ui.UnitPrice, ui.UnitCost, u.UnitName" _
                           & " FROM UnitOfITem ui INNER JOIN Unit u ON ui.UnitCode = u.UnitCode" _
                           & " WHERE ui.ItemCode = " & CSQ(iItemCode) _
                           & " ORDER BY ui.UnitFactor DESC"
            Fill_DataSet(dsUnit, "UnitOfItem")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SelectUnitOfItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsUnit
    End Function

    ''' <summary>
    ''' Loads one unit row into a UnitOfItemType through the inherited reader. Only the ODBC
    ''' connection type is handled; for any other type the struct stays at its defaults, with
    ''' IsRecord False. Codes are trimmed for matching, but the struct keeps the arguments as
    ''' passed. When no row matches, only the two codes are filled, so callers must test IsRecord
    ''' before using the numbers.
    ''' </summary>
    Public Function GetUnitOfItemRecord(ByVal iItemCode As String, ByVal iUnitCode As String) As UnitOfItemType

        ' With on the function name works on the implicit return variable, so each assignment
        ' below sets the value returned at End Function.
        With GetUnitOfItemRecord

            Try
                cmdText = " SELECT UI.ItemCode, UI.UnitCode, UI.UnitFactor, UI.UnitPrice, UI.UnitCost"
                cmdText &= ",Unit.UnitName"
                cmdText &= " FROM UnitOfItem UI"
                cmdText &= " INNER JOIN Unit ON UI.UnitCode = Unit.UnitCode"
                cmdText &= " WHERE RTRIM(UI.ItemCode) = " & CSQ(iItemCode.Trim)
                cmdText &= " AND RTRIM(UI.UnitCode) = " & CSQ(iUnitCode.Trim)
                cmdText &= " ORDER BY UI.ItemCode, UI.UnitCode"
                Execute_Reader()
                ' Odbc_Dr is read only under the ODBC connection type. Option Compare Text makes
                ' this Select Case comparison case-insensitive as well.
                Select Case LANRERO.Use_Connection_Type.ToUpper
                    Case "ODBC"
                        If Odbc_Dr.Read Then
                            .IsRecord = True
                            .ItemCode = iItemCode
                            .UnitCode = iUnitCode
                            .UnitName = Convert.ToString(Odbc_Dr.Item("UnitName"))
                            ' The Double from Convert is narrowed into the Single field, which
                            ' compiles because Option Strict is not turned on in this file.
                            .UnitFactor = Convert.ToDouble(Odbc_Dr.Item("UnitFactor"))
                            .UnitPrice = Convert.ToDouble(Odbc_Dr.Item("UnitPrice"))
                            .UnitCost = Convert.ToDouble(Odbc_Dr.Item("UnitCost"))
                        Else
                            .IsRecord = False
                            .ItemCode = iItemCode
                            .UnitCode = iUnitCode
                        End If
                        'Reads the next row from a read-only stream of data, and updates OdbcDataReader status. 
                        'Returns True if there are more rows; otherwise, False. The default position of the read pointer is prior to the first record, therefore when read is first called read asynchronously puts the read pointer on the first row of data.
                        Odbc_Dr.Close()
                End Select

            Catch ex As Exception
                ' An exception leaves the returned struct with whatever fields were set before it.
                MessageBox.Show(ex.Message, "GetUnitOfItemRecord", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same query and mapping as GetUnitOfItemRecord, including the ODBC-only branch. An exception
    ''' is stored in ERR instead of being shown.
    ''' </summary>
    Public Function Get_UnitOfItem_Import(ByVal iItemCode As String, ByVal iUnitCode As String) As UnitOfItemType

        With Get_UnitOfItem_Import

            Try
                cmdText = " SELECT UI.ItemCode, UI.UnitCode, UI.UnitFactor, UI.UnitPrice, UI.UnitCost"
                cmdText &= ",Unit.UnitName"
                cmdText &= " FROM UnitOfItem UI"
                cmdText &= " INNER JOIN Unit ON UI.UnitCode = Unit.UnitCode"
                cmdText &= " WHERE RTRIM(UI.ItemCode) = " & CSQ(iItemCode.Trim)
                cmdText &= " AND RTRIM(UI.UnitCode) = " & CSQ(iUnitCode.Trim)
                cmdText &= " ORDER BY UI.ItemCode, UI.UnitCode"
                Execute_Reader()
                Select Case LANRERO.Use_Connection_Type.ToUpper
                    Case "ODBC"
                        If Odbc_Dr.Read Then
                            .IsRecord = True
                            .ItemCode = iItemCode
                            .UnitCode = iUnitCode
                            .UnitName = Convert.ToString(Odbc_Dr.Item("UnitName"))
                            .UnitFactor = Convert.ToDouble(Odbc_Dr.Item("UnitFactor"))
                            .UnitPrice = Convert.ToDouble(Odbc_Dr.Item("UnitPrice"))
                            .UnitCost = Convert.ToDouble(Odbc_Dr.Item("UnitCost"))
                        Else
                            .IsRecord = False
                            .ItemCode = iItemCode
                            .UnitCode = iUnitCode
                        End If
                        'Reads the next row from a read-only stream of data, and updates OdbcDataReader status. 
                        'Returns True if there are more rows; otherwise, False. The default position of the read pointer is prior to the first record, therefore when read is first called read asynchronously puts the read pointer on the first row of data.
                        Odbc_Dr.Close()
                End Select

            Catch ex As Exception
                _ERR = ex.Message
            End Try
        End With
    End Function

    ''' <summary>
    ''' Insert that writes all seven listed columns and logs with the same Save_Log arguments as
    ''' AddUnit. The result is set by assigning to the function name: False on zero rows or on
    ''' error.
    ''' </summary>
    Friend Function Insert_UnitOfItem(ByVal rUnitOfItem As UnitOfItemType) As Boolean

        Try
            cmdText = " INSERT INTO UnitOfItem(ItemCode, UnitCode, UnitFactor, UnitPrice, UnitCost, UnitStatus, Barcode " _
                & ")" _
                & "VALUES( " _
                & CSQ(rUnitOfItem.ItemCode) _
                & "," & CSQ(rUnitOfItem.UnitCode) _
                & "," & rUnitOfItem.UnitFactor _
                & "," & rUnitOfItem.UnitPrice _
                & "," & rUnitOfItem.UnitCost _
                & "," & CSQ(rUnitOfItem.UnitStatus) _
                & "," & CSQ(rUnitOfItem.Barcode) _
                & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Insert_UnitOfItem = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            Else
                Insert_UnitOfItem = False
            End If
        Catch ex As Exception
            Insert_UnitOfItem = False
            MessageBox.Show("Could not add new record to UnitOfItem table!" & vbCrLf & ex.Message, "Insert_UnitOfItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Same fill-and-return pattern as SelectUnitOfItem, but it also returns UnitStatus and Barcode
    ''' for each unit.
    ''' </summary>
    Friend Function Select_UnitOfItem(ByVal dsData As DataSet, ByVal iItemCode As String) As DataSet

        Try
            cmdText = " SELECT ui.ItemCode, ui.UnitCode, ui.UnitFactor, ui.UnitPrice, ui.UnitCost, u.UnitName ,ui.UnitStatus, ui.Barcode" _
                & " FROM UnitOfITem ui" _
                & " INNER JOIN Unit u ON ui.UnitCode = u.UnitCode" _
                & " WHERE ui.ItemCode = " & CSQ(iItemCode) _
                & " ORDER BY ui.UnitFactor DESC"
            Fill_DataSet(dsData, "UnitOfItem")

        Catch ex As Exception
            MessageBox.Show("Could not read UnitOfItem data!" & vbCrLf & ex.Message, "Select_UnitOfItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Counts rows for the key pair, and any count of one or more means present. An exception also
    ''' yields False, so a database error looks the same as a missing row.
    ''' </summary>
    Friend Function Exist_UnitOfItem(ByVal xItemCode As String, ByVal xUnitCode As String) As Boolean

        Try
            cmdText = " SELECT COUNT(ItemCode) FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) _
                    & " AND UnitCode = " & CSQ(xUnitCode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect >= 1 Then
                Exist_UnitOfItem = True
            Else
                Exist_UnitOfItem = False
            End If
        Catch ex As Exception
            Exist_UnitOfItem = False
        End Try
    End Function

    ''' <summary>
    ''' Tells whether the item already has a unit with factor exactly 1, the same row
    ''' Get_UnitCode_Smallest_Import reads. Errors give False.
    ''' </summary>
    Friend Function IsExist_UnitFactor_1(ByVal xItemCode As String) As Boolean

        Try
            cmdText = " SELECT COUNT(ItemCode) FROM UnitOfItem WHERE ItemCode = " & CSQ(xItemCode) _
                    & " AND UnitFactor = 1"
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
End Class
