Option Compare Text
Option Explicit On
Imports System.Data.Odbc
Imports System.Data.SqlClient

Public Class Region
    Inherits Database
    ''' <summary>
    ''' Holds one Region row in memory. Unlike Province, the Add statements here also write
    ''' CompanyID, and Get_Region reads it back.
    ''' </summary>
    Public Structure RegionType
        ''' <summary>
        ''' Set by Get_Region: True when a row was read, False when no row matched the code.
        ''' </summary>
        Public IsRecord As Boolean

        Public RegionCode As String
        Public RegionDesc As String
        Friend CompanyID As String
    End Structure

    ''' <summary>
    ''' Last failure text recorded by the _Import methods, which do not show message boxes. The
    ''' value is only ever overwritten, never cleared.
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
    ''' Returns the RegionDesc for one code via a scalar query, or "" if the query throws.
    ''' </summary>
    Public Function GetRegionDesc(ByVal iRegionCode As String) As String
        Dim ry As String = ""
        Try
            cmdText = " SELECT RegionDesc FROM Region"
            cmdText += " WHERE RegionCode = " & CSQ(iRegionCode)

            ry = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read Region data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
        Return ry
    End Function

    ''' <summary>
    ''' Unlike the Province readers, this method returns Nothing on failure instead of an empty
    ''' DataSet, so callers must check for Nothing before binding.
    ''' </summary>
    Public Function SelectRegionAll() As DataSet
        Try
            cmdText = " SELECT RegionCode, RegionDesc"
            cmdText += " FROM Region"
            cmdText += " ORDER BY RegionCode"

            Dim ds As New DataSet
            Fill_DataSet(ds, "Region")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read Region data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query as SelectRegionAll but ordered by RegionDesc. It also returns Nothing
    ''' when the query fails.
    ''' </summary>
    Public Function SelectRegionAll_SortByName() As DataSet
        Try
            cmdText = " SELECT RegionCode, RegionDesc"
            cmdText += " FROM Region"
            cmdText += " ORDER BY RegionDesc"

            Dim ds As New DataSet
            Fill_DataSet(ds, "Region")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read Region data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows for one region code, or Nothing if the query throws.
    ''' </summary>
    Public Function SelectRegion(ByVal iRegionCode As String) As DataSet
        Try
            cmdText = " SELECT RegionCode, RegionDesc FROM Region WHERE RegionCode = " & CSQ(iRegionCode)

            Dim ds As New DataSet
            Fill_DataSet(ds, "Region")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns how many rows have this RegionCode. On an exception it returns 0, which cannot be
    ''' told apart from "not found".
    ''' </summary>
    Public Function IsExist(ByVal id As String) As Int16
        Dim ry As Int16
        Try
            cmdText = "select count(*) from Region where RegionCode =" & csq(id)
            ry = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return ry
    End Function

    ''' <summary>
    ''' Interactive insert that includes CompanyID. It writes an audit entry, with the insert flag
    ''' in the second slot, only when a row was affected.
    ''' </summary>
    Public Function AddRegion(ByVal record As RegionType) As Int16
        Try
            cmdText = " INSERT INTO Region(RegionCode, RegionDesc, CompanyID)"
            cmdText += " VALUES("
            cmdText += CSQ(record.RegionCode)
            cmdText += ", " & CSQ(record.RegionDesc)
            cmdText += ", " & CSQ(record.CompanyID)
            cmdText += ")"

            ' Executes the INSERT statement built in cmdText above.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not add new record to Region!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Silent import insert with the same columns as AddRegion and no audit log. It returns True
    ''' only when a row was inserted; otherwise ERR is set.
    ''' </summary>
    Public Function AddRegion_Import(ByVal record As RegionType) As Boolean
        Try
            cmdText = " INSERT INTO Region(RegionCode, RegionDesc, CompanyID)"
            cmdText += " VALUES("
            cmdText += CSQ(record.RegionCode)
            cmdText += ", " & CSQ(record.RegionDesc)
            cmdText += ", " & CSQ(record.CompanyID)
            cmdText += ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
            Else
                result = False
                ' Covers the case where no exception occurred but no row changed, so ERR still
                ' gets a reason.
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Interactive update keyed on RegionCode. It changes only RegionDesc, so CompanyID is left as
    ''' stored. It logs with the edit flag in the third slot only when a row was changed.
    ''' </summary>
    Public Function EditRegion(ByVal record As RegionType) As Int16
        Try
            cmdText = " UPDATE Region SET"
            cmdText += " RegionDesc = " & CSQ(record.RegionDesc)
            cmdText += " WHERE RegionCode = " & CSQ(record.RegionCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to Region!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Import counterpart of EditRegion. It returns False and sets ERR when no row matched or the
    ''' update threw.
    ''' </summary>
    Public Function EditRegion_Import(ByVal record As RegionType) As Boolean
        Try
            cmdText = " UPDATE Region SET"
            cmdText += " RegionDesc = " & CSQ(record.RegionDesc)
            cmdText += " WHERE RegionCode = " & CSQ(record.RegionCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
            Else
                result = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns True whenever the DELETE runs without an exception, including when no row had that
    ''' code.
    ''' </summary>
    Public Function DeleteRegion_Import(ByVal iRegionCode As String) As Boolean
        Try
            cmdText = "DELETE FROM Region"
            cmdText += " WHERE RegionCode = " & CSQ(iRegionCode)

            recordAffect = Execute_NonQuery()
            result = True
        Catch ex As Exception
            _ERR = ex.Message
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' This overload returns a Boolean, not a row count. True means the DELETE ran, even if nothing
    ''' matched. The audit entry, with the delete flag in the fourth slot, is written only when a
    ''' row was removed.
    ''' </summary>
    Public Function DeleteRegion(ByVal iRegionCode As String) As Boolean
        Try
            cmdText = "DELETE FROM Region"
            cmdText += " WHERE RegionCode = " & CSQ(iRegionCode)

            recordAffect = Execute_NonQuery()
            result = True

            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from Region!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Deletes only when both RegionCode and CompanyID match, and returns the row count, or 0 on
    ''' error. Unlike the one-argument overload, it writes no audit entry.
    ''' </summary>
    Public Function DeleteRegion(ByVal iRegionCode As String, ByVal iCompanyID As String) As Int16
        Try
            cmdText = "DELETE FROM Region"
            cmdText += " WHERE RegionCode = " & CSQ(iRegionCode)
            cmdText += " AND CompanyID = " & CSQ(iCompanyID)

            recordAffect = Execute_NonQuery()
            result = True
        Catch ex As Exception
            MessageBox.Show("Could not delete record from Region!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
            recordAffect = 0
        End Try
        Return recordAffect
    End Function


    ''' <summary>
    ''' Reads one region, including CompanyID, into a RegionType. Callers check IsRecord to tell a
    ''' found row from a missing one.
    ''' </summary>
    Friend Function Get_Region(ByVal iRegionCode As String) As RegionType
        Dim rec As New RegionType
        Try
            cmdText = " SELECT RegionCode, RegionDesc, CompanyID FROM Region WHERE RegionCode = " & CSQ(iRegionCode)
            Execute_Reader()
            ' Only the ODBC path reads a row. Any other connection type returns the default
            ' record, with IsRecord False.
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If Odbc_Dr.Read Then
                        rec.IsRecord = True
                        rec.RegionCode = CV.String(Odbc_Dr("RegionCode"))
                        rec.RegionDesc = CV.String(Odbc_Dr("RegionDesc"))
                        rec.CompanyID = CV.String(Odbc_Dr("CompanyID"))
                    Else
                        rec.IsRecord = False
                        ' Keeps the requested code on a not-found result.
                        rec.RegionCode = iRegionCode
                    End If
                    ' Closes the reader on both branches once the single Read is done.
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show("Could not read Region data!" & vbNewLine & ex.Message, "Get_Region", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return rec
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet with all regions ordered by code and returns that same instance.
    ''' </summary>
    Friend Function Select_Region_View(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT RegionCode, RegionDesc FROM Region ORDER BY RegionCode"
            Fill_DataSet(dsData, "Region")
        Catch ex As Exception
            MessageBox.Show("Could not read Region data!" & vbNewLine & ex.Message, "Select_Region_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet with the one matching region. An unknown code leaves the "Region"
    ''' table empty.
    ''' </summary>
    Friend Function Select_Region_View(ByRef dsData As DataSet, ByVal iRegionCode As String) As DataSet
        Try
            cmdText = " SELECT RegionCode, RegionDesc FROM Region WHERE RegionCode = " & CSQ(iRegionCode)
            Fill_DataSet(dsData, "Region")
        Catch ex As Exception
            MessageBox.Show("Could not read Region data!" & vbNewLine & ex.Message, "Select_Region_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

End Class
