Option Compare Text

Imports System.Data.SqlClient
''' <summary>
''' Counterpart of TripSchedule for the Unit table: each method fills the inherited cmdText and then
''' runs it. The interactive methods log successes and show dialogs, while the _Import methods
''' report through _ERR.
''' </summary>
Public Class Unit
    Inherits Database
#Region "TYPE"
    Structure UnitType
        Public UnitCode As String
        Public UnitName As String
        Friend CompanyID As String
    End Structure
#End Region
#Region "VARIABLE"
    Dim _ERR As String
    ''' <summary>
    ''' As in TripSchedule, assigning any value clears the stored message instead of storing it.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(value As String)
            _ERR = ""
        End Set
    End Property
#End Region
#Region "FUNCTION & SUB"
    ''' <summary>
    ''' Returns the number of rows with this UnitCode, so 0 means absent. If the query throws, a
    ''' dialog is shown and the function returns the Int16 default of 0, which looks the same as
    ''' absent.
    ''' </summary>
    Public Function IsExist(ByVal id As String) As Int16
        Try
            cmdText = "select count(*) from Unit where UnitCode =" & CSQ(id)
            IsExist = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the affected row count, which is 1 when the insert succeeds; the statement is logged
    ''' only when a row was written.
    ''' </summary>
    Public Function AddUnit(ByVal record As UnitType) As Int16
        Try
            cmdText = "INSERT INTO Unit(UnitCode, UnitName) VALUES(" & CSQ(record.UnitCode) & ", " & CSQ(record.UnitName) & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not add new record to Unit table!" & vbCrLf & ex.Message, "AddUnit", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        AddUnit = recordAffect
    End Function
    Public Function AddUnit_Import(ByVal record As UnitType) As Boolean
        Try
            cmdText = "INSERT INTO Unit(UnitCode, UnitName) VALUES(" & CSQ(record.UnitCode) & ", " & CSQ(record.UnitName) & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                AddUnit_Import = True
            Else
                AddUnit_Import = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            AddUnit_Import = False
        End Try
    End Function
    ''' <summary>
    ''' Changes only UnitName; UnitCode is the match key and cannot be changed here. A return of 0
    ''' means no unit had that code.
    ''' </summary>
    Public Function EditUnit(ByVal record As UnitType) As Int16
        Try
            cmdText = "UPDATE Unit SET UnitName = " & CSQ(record.UnitName) & " WHERE UnitCode = " & CSQ(record.UnitCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to Unit table!" & vbCrLf & ex.Message, "EditUnit", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        EditUnit = recordAffect
    End Function
    ''' <summary>
    ''' Silent edit for import: returns False with _ERR set when no row matched or the statement
    ''' threw.
    ''' </summary>
    Public Function EditUnit_Import(ByVal record As UnitType) As Boolean
        Try
            cmdText = "UPDATE Unit SET UnitName = " & CSQ(record.UnitName) & " WHERE UnitCode = " & CSQ(record.UnitCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                EditUnit_Import = True
            Else
                EditUnit_Import = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            EditUnit_Import = False
        End Try
    End Function
    ''' <summary>
    ''' Returns True whenever the statement runs without an exception, even when no unit had that
    ''' code, so the caller cannot tell whether anything was deleted.
    ''' </summary>
    Public Function DeleteUnit_Import(ByVal iUnitCode As String) As Boolean
        Try
            cmdText = "DELETE FROM Unit WHERE UnitCode = " & CSQ(iUnitCode)
            recordAffect = Execute_NonQuery()
            DeleteUnit_Import = True
        Catch ex As Exception
            _ERR = ex.Message
            DeleteUnit_Import = False
        End Try
    End Function
    ''' <summary>
    ''' Interactive delete that returns the row count and logs only when a row was removed.
    ''' </summary>
    Public Function DeleteUnit(ByVal iUnitCode As String) As Int16
        Try
            cmdText = "DELETE FROM Unit WHERE UnitCode = " & CSQ(iUnitCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete out of record from Unit table!" & vbCrLf & ex.Message, "DeleteUnit", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        DeleteUnit = recordAffect
    End Function
    ''' <summary>
    ''' Unlike the TripSchedule readers, a failure still returns the DataSet created above rather
    ''' than Nothing, so callers get a possibly empty DataSet after the dialog.
    ''' </summary>
    Public Function GetUnit() As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT UnitCode, UnitName FROM Unit ORDER BY UnitCode"
            Fill_DataSet(ds, "Unit")
        Catch ex As Exception
            MessageBox.Show("Could not read Unit data!" & vbCrLf & ex.Message, "GetUnit", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        GetUnit = ds
    End Function
    ''' <summary>
    ''' Same as the list overload but filtered to one code, so the "Unit" table holds only rows with
    ''' that UnitCode.
    ''' </summary>
    Public Function GetUnit(ByVal iUnitCode As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT UnitCode, UnitName FROM Unit WHERE UnitCode = " & CSQ(iUnitCode)
            Fill_DataSet(ds, "Unit")
        Catch ex As Exception
            MessageBox.Show("Could not read Unit data!" & vbCrLf & ex.Message, "GetUnit", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        GetUnit = ds
    End Function
    Public Function GetUnitName(ByVal iUnitCode As String) As String
        ' Starting from an empty string means a caught exception makes the function return ""
        ' rather than Nothing.
        GetUnitName = ""
        Try
            cmdText = "SELECT UnitName FROM Unit WHERE UnitCode = " & CSQ(iUnitCode)
            GetUnitName = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read Unit data!" & vbCrLf & ex.Message, "GetUnitName", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region
End Class
