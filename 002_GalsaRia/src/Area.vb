Option Compare Text

Imports System.String
Imports System.Data

''' <summary>
''' Reads and writes rows of the Area table. Every method builds a SQL statement in cmdText, with
''' each value passed through CSQ, and then calls a runner such as Fill_DataSet, Execute_NonQuery,
''' Execute_Scalar_String or Execute_Reader that takes no arguments and works on that text. The
''' order inside each method is therefore fixed: finish cmdText, then run it. Two error styles sit
''' side by side: the interactive methods show a MessageBox and return a default, while the *_Import
''' methods stay silent and leave the reason in _ERR for the caller to read through ERR.
''' </summary>
Public Class Area
    Inherits GalsaRia.Database

    ''' <summary>
    ''' Carries one Area row between callers and this class. IsRecord is filled only by Get_Area,
    ''' where it tells a found row from a miss. CompanyID and RegionCode are Friend, so outside the
    ''' assembly only the Dim fields, which are public in a Structure, can be seen.
    ''' </summary>
    Public Structure AreaType
        Dim IsRecord As Boolean
        Dim AreaCode As String
        Dim AreaDesc As String
        Friend CompanyID As String
        Friend RegionCode As String
    End Structure

    ''' <summary>
    ''' Holds the last failure text from the *_Import methods: either the exception message or a
    ''' copy of _ERR_MSG when no row was affected. A successful call does not reset it, so it can
    ''' still hold an earlier message.
    ''' </summary>
    Private _ERR As String
    ''' <summary>
    ''' Reading returns the stored text. Any assignment, whatever value is given, empties it, so
    ''' callers clear the message with a plain ERR = "" before the next import step.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal Value As String)

            _ERR = ""
        End Set
    End Property

    ''' <summary>
    ''' Returns the AreaDesc for one code as a single scalar value. The match is on AreaCode alone,
    ''' with no CompanyID condition.
    ''' </summary>
    Public Function GetAreaDesc(ByVal iAreaCode As String) As String
        '==========================================================
        ' Function      : Get AreaDesc from Area Table
        ' Assumption(s) : - 
        ' Parameter(s)  : - AreaCode 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 04 Dec 2004
        '==========================================================

        Dim AreaDesc As String
        ' Starts as an empty string, so the function still returns "" after the error box is shown
        ' if the query throws.
        AreaDesc = ""
        Try
            cmdText = " SELECT AreaDesc FROM Area"
            cmdText = cmdText + " WHERE AreaCode = " + CSQ(iAreaCode)
            AreaDesc = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read Area data!" + vbCrLf + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return AreaDesc
    End Function


    ''' <summary>
    ''' Loads every area's code and description, ordered by code. On failure it shows an error and
    ''' returns Nothing, so a caller that binds the result must check for Nothing first.
    ''' </summary>
    Public Function SelectAreaAll() As DataSet
        '========================================================================
        ' Function      : Select all data Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 19 Oct 2004
        '========================================================================

        Try
            cmdText = " SELECT AreaCode, AreaDesc"
            cmdText += " FROM Area"
            cmdText += " ORDER BY AreaCode"
            Dim dsArea As New DataSet
            ' Rows land in a table named "Area" inside the new DataSet, and callers find the rows
            ' under that table name.
            Fill_DataSet(dsArea, "Area")
            Return dsArea
        Catch ex As Exception
            MessageBox.Show("Could not read Area data!" + vbCrLf + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Same query as SelectAreaAll, but ordered by AreaDesc, so the rows are in alphabetical order
    ''' of description rather than code.
    ''' </summary>
    Public Function SelectAreaAll_SortByName() As DataSet
        '========================================================================
        ' Function      : Select all data Area sort by name
        ' Assumption(s) : - 
        ' Parameter(s)  : - 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 08 Jul 2006
        '========================================================================

        Try
            cmdText = " SELECT AreaCode, AreaDesc"
            cmdText += " FROM Area"
            cmdText += " ORDER BY AreaDesc"
            Dim dsArea As New DataSet
            Fill_DataSet(dsArea, "Area")
            Return dsArea
        Catch ex As Exception
            MessageBox.Show("Could not read Area data!" + vbCrLf + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function



    ''' <summary>
    ''' The argument is compared with AreaCode, not with a region column. For example, passing "N1"
    ''' returns only the row or rows whose AreaCode is "N1", with code and description.
    ''' </summary>
    Public Function SelectArea(ByVal iRegionCode As String) As DataSet
        '========================================================================
        ' Function      : Select Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - iRegionCode 
        ' Returns       : - Dataset of Area
        ' Status        : - Complete 
        ' History       : 19 Oct 2004
        '========================================================================

        Try
            cmdText = " SELECT AreaCode, AreaDesc FROM Area WHERE AreaCode = " + CSQ(iRegionCode)
            Dim dsArea As New DataSet
            Fill_DataSet(dsArea, "Area")
            Return dsArea
        Catch ex As Exception
            MessageBox.Show("Could not read Area data!" + vbCrLf + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts only AreaCode and AreaDesc; the RegionCode and CompanyID in the record are not
    ''' written by this method. The Short returned is recordAffect, the row count reported by
    ''' Execute_NonQuery, so a single successful insert gives 1.
    ''' </summary>
    Public Function AddArea(ByVal record As AreaType) As Short
        '========================================================================
        ' Function      : Add Area
        ' Assumption(s) : -
        ' Parameter(s)  : - AreaType
        ' Returns       : -
        ' Status        : - Complete
        ' History       : 22 Oct 2004
        '========================================================================

        Try
            cmdText = " INSERT INTO Area(AreaCode, AreaDesc)"
            cmdText += " VALUES("
            cmdText += CSQ(record.AreaCode)
            cmdText += ", " + CSQ(record.AreaDesc)
            cmdText += ")"
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not add new record to Area!" + vbCrLf + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return recordAffect
    End Function


    ''' <summary>
    ''' Inserts all four columns without a message box or a log entry. It returns True only when at
    ''' least one row was inserted; otherwise it returns False and the reason is in _ERR.
    ''' </summary>
    Public Function AddArea_Import(ByVal record As AreaType) As Boolean
        '========================================================================
        ' Function      : Add Area
        ' Assumption(s) : -
        ' Parameter(s)  : - AreaType
        ' Returns       : -
        ' Status        : - Complete
        ' History       : 06 Mar 2008
        '========================================================================

        Try
            cmdText = " INSERT INTO Area(AreaCode, AreaDesc, RegionCode, CompanyID)"
            cmdText += " VALUES("
            cmdText += CSQ(record.AreaCode)
            cmdText += ", " + CSQ(record.AreaDesc)
            cmdText += ", " + CSQ(record.RegionCode)
            cmdText += ", " + CSQ(record.CompanyID)
            cmdText += ")"
            recordAffect = Execute_NonQuery()

            ' A statement that runs without an exception but touches no rows still counts as a
            ' failure. The text of _ERR_MSG, which is not set here, is copied so the caller has
            ' something to report.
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
    ''' Changes AreaDesc and RegionCode on the row that matches both AreaCode and CompanyID; the two
    ''' key columns themselves are never changed. The return value is the count of rows updated, so
    ''' 0 means no row has that code and company pair.
    ''' </summary>
    Public Function EditArea(ByVal record As AreaType) As Short
        '========================================================================
        ' Function      : Edit Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - AreaType 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 22 Oct 2004
        '========================================================================

        Try
            cmdText = " UPDATE Area SET"
            cmdText = cmdText + " AreaDesc = " + CSQ(record.AreaDesc)
            cmdText = cmdText + ", RegionCode = " + CSQ(record.RegionCode)
            cmdText = cmdText + " WHERE AreaCode = " + CSQ(record.AreaCode)
            cmdText = cmdText + " AND CompanyID = " + CSQ(record.CompanyID)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to Area!" + vbCrLf + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return recordAffect
    End Function


    ''' <summary>
    ''' Updates AreaDesc only and matches on AreaCode alone. If the same code exists under several
    ''' CompanyID values, each of those rows gets the new description, and recordAffect counts all
    ''' of them. True means at least one row changed.
    ''' </summary>
    Public Function EditArea_Import(ByVal record As AreaType) As Boolean
        '========================================================================
        ' Function      : Edit Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - AreaType 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 22 Oct 2004
        '========================================================================

        Try
            cmdText = " UPDATE Area SET"
            cmdText = cmdText + " AreaDesc = " + CSQ(record.AreaDesc)
            cmdText = cmdText + " WHERE AreaCode = " + CSQ(record.AreaCode)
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
    ''' Returns True whenever the DELETE runs without an exception, even when no row had that code,
    ''' because recordAffect is not checked. On an exception it returns False with the message in
    ''' _ERR.
    ''' </summary>
    Public Function DeleteArea_Import(ByVal iAreaCode As String) As Boolean
        '========================================================================
        ' Function      : Delete Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - AreaCode 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 22 Oct 2004
        '========================================================================

        Try
            cmdText = "DELETE FROM Area"
            cmdText = cmdText + " WHERE AreaCode = " + CSQ(iAreaCode)
            recordAffect = Execute_NonQuery()

            Return True
        Catch ex As Exception
            _ERR = ex.Message

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every row with the given code, across all companies. The boolean result only tells
    ''' whether the statement ran; a code that matched nothing still returns True.
    ''' </summary>
    Public Function DeleteArea(ByVal iAreaCode As String) As Boolean
        '========================================================================
        ' Function      : Delete Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - AreaCode 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 22 Oct 2004
        '========================================================================

        Try
            cmdText = "DELETE FROM Area"
            cmdText = cmdText + " WHERE AreaCode = " + CSQ(iAreaCode)
            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                ' The exact SQL text just run goes to LANRERO.Save_Log, but only when rows were
                ' really deleted. The numeric arguments differ by operation: Add_Area sets the
                ' second of the last five to 1, Edit_Area the third, and this method the fourth.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If

            Return True

        Catch ex As Exception
            MessageBox.Show("Could not delete record from Area!" + vbCrLf + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' This overload also requires CompanyID to match, so the same code under other companies is
    ''' left alone. It writes no log and returns True even when no row matched.
    ''' </summary>
    Public Function DeleteArea(ByVal iAreaCode As String, ByVal iCompanyID As String) As Boolean
        '========================================================================
        ' Function      : Delete Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - AreaCode 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 22 Oct 2004
        '========================================================================

        Try
            cmdText = "DELETE FROM Area"
            cmdText = cmdText + " WHERE AreaCode = " + CSQ(iAreaCode)
            cmdText = cmdText + " AND CompanyID = " + CSQ(iCompanyID)
            recordAffect = Execute_NonQuery()

            Return True
        Catch ex As Exception
            MessageBox.Show("Could not delete record from Area!" + vbCrLf + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Returns how many Area rows have this code, so 0 means the code is free and any positive
    ''' value means it is taken. If the query throws, the message is shown and the function ends
    ''' without a Return, so it yields the Short default of 0.
    ''' </summary>
    Public Function IsExist(ByVal id As String) As Short
        '========================================================================
        ' Function      : Check whether an Area exists
        ' Assumption(s) : - 
        ' Parameter(s)  : - AreaCode 
        ' Returns       : - Number of matching Area records
        ' Status        : - Complete 
        ' History       : 07 Apr 2006
        '========================================================================

        Try
            cmdText = "select count(*) from Area where AreaCode =" + CSQ(id)
            Return Execute_Scalar_Integer()
        Catch eX As Exception
            MessageBox.Show(eX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Inserts all four columns and reports success as a Boolean. The result is set by assigning to
    ''' the function name instead of using Return, so every branch must assign it, including the
    ''' Catch.
    ''' </summary>
    Public Function Add_Area(ByVal record As AreaType) As Boolean
        '========================================================================
        ' Function      : Add a Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 06 Nov 2005
        '========================================================================

        Try
            cmdText = " INSERT INTO Area(AreaCode, AreaDesc, RegionCode, CompanyID)"
            cmdText += " VALUES("
            cmdText += CSQ(record.AreaCode)
            cmdText += "," + CSQ(record.AreaDesc)
            cmdText += "," + CSQ(record.RegionCode)
            cmdText += "," + CSQ(record.CompanyID)
            cmdText += ")"
            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                Add_Area = True
                ' The log call comes after the row count is checked, so only an insert that added
                ' a row is recorded, with the SQL text that did it.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            Else
                Add_Area = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Add_Area")
            Add_Area = False
        End Try
    End Function


    ''' <summary>
    ''' Updates AreaDesc and RegionCode matched on AreaCode only, unlike EditArea, which also checks
    ''' CompanyID. Every company's row with that code is changed. It returns True and writes a log
    ''' entry only when at least one row was updated.
    ''' </summary>
    Friend Function Edit_Area(ByVal record As AreaType) As Boolean
        '========================================================================
        ' Function      : Update Area's record
        ' Assumption(s) : - 
        ' Parameter(s)  : - Record of AreaType
        ' Returns       : - Boolean
        ' Status        : - Complete 
        ' History       : 06 Nov 2005
        '========================================================================

        Try
            cmdText = " UPDATE Area SET"
            cmdText = cmdText + " AreaDesc = " + CSQ(record.AreaDesc)
            cmdText = cmdText + ",RegionCode = " + CSQ(record.RegionCode)
            cmdText = cmdText + " WHERE AreaCode = " + CSQ(record.AreaCode)
            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                Edit_Area = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Edit_Area = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Edit_Area")
            Edit_Area = False
        End Try
    End Function


    ''' <summary>
    ''' Reads one Area row through a data reader into an AreaType. Only the "ODBC" connection type
    ''' has a branch; for any other value nothing is read and the structure comes back with its
    ''' default values, IsRecord False and Nothing in the strings. With Option Compare Text in
    ''' force, the Case comparison already ignores letter case.
    ''' </summary>
    Friend Function Get_Area(ByVal iAreaCode As String) As AreaType
        '========================================================================
        ' Function      : Get Area's record
        ' Assumption(s) : - 
        ' Parameter(s)  : - Area code
        ' Returns       : - Record of AreaType
        ' Status        : - Complete 
        ' History       : 06 Nov 2005
        '                 14 Apr 2011 - Modified for Epicor
        '========================================================================

        Try
            cmdText = " SELECT AreaCode, AreaDesc, RegionCode, CompanyID"
            cmdText += " FROM Area"
            cmdText = cmdText + " WHERE AreaCode = " + CSQ(iAreaCode)
            Execute_Reader()

            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    ' A single Read is done, so when several rows share the code, only the first
                    ' one the reader returns is used. On a miss, AreaCode is still set to the
                    ' requested code, so the returned record always carries the code that was
                    ' asked for.
                    If Odbc_Dr.Read Then
                        'Have record
                        Get_Area.IsRecord = True

                        Get_Area.AreaCode = CV.String(Odbc_Dr("AreaCode"))
                        Get_Area.AreaDesc = CV.String(Odbc_Dr("AreaDesc"))
                        Get_Area.RegionCode = CV.String(Odbc_Dr("RegionCode"))
                        Get_Area.CompanyID = CV.String(Odbc_Dr("CompanyID"))
                    Else
                        'Have no record
                        Get_Area.IsRecord = False
                        Get_Area.AreaCode = iAreaCode
                    End If
                    ' Closed in both the found and not-found paths before the function returns. If
                    ' an exception is raised before this line, the reader is left as it was.
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show("Could not read Area data!" + vbCrLf + ex.Message, "Get_Area", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function


    ''' <summary>
    ''' Fills the caller's DataSet under the table name "Area" instead of creating a new one, and
    ''' returns that same object. It also returns it after an error, so the caller gets whatever the
    ''' DataSet held.
    ''' </summary>
    Friend Function Select_Area_View(ByRef dsData As DataSet) As DataSet
        '========================================================================
        ' Function      : Select all data Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 22 Oct 2004
        '========================================================================

        Try
            cmdText = " SELECT AreaCode, AreaDesc FROM Area ORDER BY AreaCode"
            Fill_DataSet(dsData, "Area")
        Catch ex As Exception
            MessageBox.Show("Could not read Area data!" + vbCrLf + ex.Message, "Select_Area_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function


    ''' <summary>
    ''' Same as the overload above, but only rows whose AreaCode equals the given code are loaded
    ''' into the caller's DataSet.
    ''' </summary>
    Friend Function Select_Area_View(ByRef dsData As DataSet, ByVal iAreaCode As String) As DataSet
        '========================================================================
        ' Function      : Select all data Area
        ' Assumption(s) : - 
        ' Parameter(s)  : - 
        ' Returns       : - 
        ' Status        : - Complete 
        ' History       : 22 Oct 2004
        '========================================================================

        Try
            cmdText = " SELECT AreaCode, AreaDesc FROM Area WHERE AreaCode = " + CSQ(iAreaCode)
            Fill_DataSet(dsData, "Area")
        Catch ex As Exception
            MessageBox.Show("Could not read Area data!" + vbCrLf + ex.Message, "Select_Area_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function
End Class
