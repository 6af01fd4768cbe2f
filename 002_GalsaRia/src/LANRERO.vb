' Keeps application-wide state in shared members: connection strings, database and report server
' names, connection type and driver, login credentials, the detected calendar and the current
' task. Date and time properties rebuild their text from the clock on every read rather than
' caching it. Save_Log and Save_Log_Login stamp a UserLog.UserLogRecord with the current date and
' time plus task details and hand it to mDeclaration.UserLOGObj.Save_UserLog, returning its
' result. GET_CALENDAR_TYPE must run before UseCalendar reflects the current culture; the
' remaining helpers fade in a form and show a permission warning.
Option Compare Text

<Assembly: CLSCompliant(True)> 
Public Class LANRERO

#Region "Declare Application Version (Public)"

    'Change Version Only...
    Public Const BackOffice_Version As String = "7.02.09.LANRERO"

#End Region

#Region "Declare Package for Customer Editor"

    ''' <summary>
    ''' Start at False and "0.00.00"; nothing in this class assigns them afterwards.
    ''' </summary>
    Public Shared Invalid_Version As Boolean = False
    Public Shared Database_Version As String = "0.00.00"

#End Region

#Region "Declare Application Executable File Information"

    Public Const CopyRight As String = "CopyRight 2011  Northwind Systems Co., Ltd."
    Public Const Update As String = "Update 01/02/2017"

#End Region

#Region "Declare Connection SQL (Private)"
    ''' <summary>
    ''' Both names on this line are declared As String.
    ''' </summary>
    Private Shared _Connection_String, _Connection_Report As String
    Private Shared _Use_Database_Name As String
    Private Shared _Use_Database_Index As String
    Private Shared _Use_Report_Server_Name As String
    Private Shared _Use_Report_Database_Name As String
    Private Shared _DB_UID As String = "dba"
    Private Shared _DB_PWD As String = "YOUR_DB_PASSWORD"
#End Region

#Region "Declare DataBase Server Name (Private)"
    ''' <summary>
    ''' Upper bound 5 gives six slots, indexes 0 through 5, all Nothing until assigned.
    ''' </summary>
    Private Shared _Database_Name(5) As String
#End Region

#Region "Declare ReConnection Database (Private)"
    ''' <summary>
    ''' Defaults to True until ReConnectDatabase_Auto is set.
    ''' </summary>
    Private Shared _ReConnectDatabase_Auto As Boolean = True
#End Region

#Region "Declare DateTime Culture (Private)"
    ''' <summary>
    ''' An enum field starts at 0, so UseCalendar reports ThaiBuddhistCalendar until
    ''' GET_CALENDAR_TYPE runs.
    ''' </summary>
    Private Shared _UseCalendar As CalendarType
    Private Shared _CurrentDate As String
    Private Shared _CurrentTime As String
    Private Shared _CurrentTimeHHmmss As String
#End Region

#Region "Declare Connection DB Type"
    ''' <summary>
    ''' Defaults to ODBC with an empty driver name until the setters below are used.
    ''' </summary>
    Private Shared _Use_Connection_Type As String = "ODBC"
    Private Shared _DB_DRIVER As String = ""
#End Region

#Region "Declare LogoinStruc (Public)"
    Public Structure LoginAccount
        Dim IsLogin As String
        Dim UserID As String
        Dim UserName As String
        Dim EmpCode As String

    End Structure
#End Region

#Region "Declare TaskRecordStruc (Public)"
    Public Structure TaskRecord
        Dim MainMenu As String
        Dim TaskID As String
        Dim ScreenName As String
        Dim ChangeData As String
    End Structure

#End Region

#Region "Declare Parameter"
    ''' <summary>
    ''' One copy for the whole assembly; being a structure field, assigning
    ''' LANRERO.CurrentTask.TaskID changes it in place, while editing a local copy of it does not.
    ''' </summary>
    Friend Shared CurrentTask As New TaskRecord
#End Region

#Region "Enumerator"
    Enum CalendarType
        ThaiBuddhistCalendar = 0
        GregorianCalendar = 1
    End Enum
#End Region

#Region "Route Language"
    ''' <summary>
    ''' No member of this class changes it, so Show_MSG_Permission takes the Thai branch.
    ''' </summary>
    Private Shared Thai_Version As Boolean = True
#End Region

#Region "Property LogoinStruc"

    Public Shared Property ConnectionString() As String
        Get
            Return _Connection_String
        End Get
        Set(ByVal value As String)
            _Connection_String = value

        End Set
    End Property

    Public Shared Property ConnectionReport() As String
        Get
            Return _Connection_Report
        End Get
        Set(ByVal value As String)
            _Connection_Report = value

        End Set
    End Property

    ''' <summary>
    ''' Returns the array itself, not a copy, so callers writing an element change the shared list;
    ''' the setter replaces the whole array, whatever its length.
    ''' </summary>
    Public Shared Property DatabaseName() As String()
        Get
            Return _Database_Name
        End Get
        Set(ByVal value As String())
            _Database_Name = value

        End Set
    End Property

    Public Shared Property Use_DatabaseName() As String
        Get
            Return _Use_Database_Name
        End Get
        Set(ByVal value As String)
            _Use_Database_Name = value

        End Set
    End Property

    ''' <summary>
    ''' Backed by a String field, so the setter stores the number as text and the getter converts it
    ''' back to Short on each read.
    ''' </summary>
    Public Shared Property Use_DatabaseIndex() As Short
        Get
            Return _Use_Database_Index
        End Get
        Set(ByVal value As Short)
            _Use_Database_Index = value
        End Set
    End Property

    Public Shared Property Use_ReportServerName() As String
        Get
            Return _Use_Report_Server_Name
        End Get
        Set(ByVal value As String)
            _Use_Report_Server_Name = value

        End Set
    End Property

    Public Shared Property Use_ReportDatabaseName() As String
        Get
            Return _Use_Report_Database_Name
        End Get
        Set(ByVal value As String)
            _Use_Report_Database_Name = value

        End Set
    End Property

    ''' <summary>
    ''' Read-only; the values come only from the field initialisers above.
    ''' </summary>
    Public Shared ReadOnly Property DB_UID() As String
        Get
            Return _DB_UID
        End Get
    End Property

    Public Shared ReadOnly Property DB_PWD() As String
        Get
            Return _DB_PWD
        End Get
    End Property

    Public Shared Property ReConnectDatabase_Auto() As Boolean
        Get
            Return _ReConnectDatabase_Auto
        End Get
        Set(ByVal value As Boolean)
            _ReConnectDatabase_Auto = value
        End Set
    End Property

    Public Shared ReadOnly Property UseCalendar() As CalendarType
        Get
            Return _UseCalendar
        End Get
    End Property

    ''' <summary>
    ''' Each read takes Now afresh and overwrites the shared field, so the field only remembers the
    ''' last value read by any caller.
    ''' </summary>
    Public Shared ReadOnly Property CurrentDate() As String
        Get
            _CurrentDate = CV.StringDateEN(Now)
            Return _CurrentDate
        End Get
    End Property

    ''' <summary>
    ''' A parameterised property: the separator is passed through to CV.StringDateEN_YYMMDD on every
    ''' read.
    ''' </summary>
    Public Shared ReadOnly Property CurrentDate_YYMMDD(ByVal split As String) As String
        Get
            _CurrentDate = CV.StringDateEN_YYMMDD(Now, split)
            Return _CurrentDate
        End Get
    End Property

    ''' <summary>
    ''' Same 24-hour text as CurrentTime_HHmm, both sharing one backing field; at 14:05:09 each
    ''' returns 14:05.
    ''' </summary>
    Public Shared ReadOnly Property CurrentTime() As String
        Get
            _CurrentTime = Now.ToString("HH:mm")
            Return _CurrentTime
        End Get
    End Property

    Public Shared ReadOnly Property CurrentTime_HHmm() As String
        Get
            _CurrentTime = Now.ToString("HH:mm")
            Return _CurrentTime
        End Get
    End Property

    ''' <summary>
    ''' At 14:05:09 this returns 14:05:09; both log helpers use it for the log time.
    ''' </summary>
    Public Shared ReadOnly Property CurrentTime_HHmmss() As String
        Get
            _CurrentTimeHHmmss = Now.ToString("HH:mm:ss")
            Return _CurrentTimeHHmmss
        End Get
    End Property

    Public Shared Property Use_Connection_Type() As String
        Get
            Return _Use_Connection_Type
        End Get
        Set(ByVal value As String)
            _Use_Connection_Type = value
        End Set
    End Property

    Public Shared Property DB_DRIVER() As String
        Get
            Return _DB_DRIVER
        End Get
        Set(ByVal value As String)
            _DB_DRIVER = value
        End Set
    End Property
#End Region

#Region "Method GET_CALENDAR_TYPE"
    ''' <summary>
    ''' The calendar class name comparison is case-insensitive under Option Compare Text; any other
    ''' calendar, or a failure reading the culture, selects Gregorian.
    ''' </summary>
    Public Shared Sub GET_CALENDAR_TYPE()
        Try
            Dim CalendarName As String = System.Globalization.CultureInfo.CurrentCulture.Calendar.GetType().Name
            If CalendarName = "ThaiBuddhistCalendar" Then
                _UseCalendar = CalendarType.ThaiBuddhistCalendar
            Else
                _UseCalendar = CalendarType.GregorianCalendar
            End If
        Catch ex As Exception
            _UseCalendar = CalendarType.GregorianCalendar
        End Try
    End Sub
#End Region

#Region "Form Effect"

    ''' <summary>
    ''' Fades the form in over eleven steps, 0 to 1.0 in tenths, pumping window messages 102 times
    ''' per step, so the fade's length depends on how fast those calls return rather than on a
    ''' timer; returns True once fully visible.
    ''' </summary>
    Public Shared Function Form_Opacity(ByRef currentForm As Form) As Boolean
        Try
            currentForm.Opacity = 0.0
            For _iValue As Integer = 0 To 100 Step 10
                ' The / operator yields a Double here, so 30 becomes 0.3 rather than being
                ' truncated to 0.
                currentForm.Opacity = _iValue / 100
                For a As Integer = 0 To 100
                    Application.DoEvents()
                Next
                Application.DoEvents()
            Next

            Form_Opacity = True
        Catch ex As Exception
            Form_Opacity = False
            currentForm.Opacity = 100
            MessageBox.Show(ex.Message, "Form_Opacity", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "Method Save Log"

    ''' <summary>
    ''' Builds a log record with an empty UserID and Status N, copies the task's menu, id and screen
    ''' name, and returns whatever Save_UserLog returns; any exception shows an error box and
    ''' returns False.
    ''' </summary>
    Public Shared Function Save_Log(ByVal iCurrentTask As TaskRecord, ByVal iChangeData As String, ByVal iCmdText As String, ByVal iViewed As Short, ByVal iCreated As Short, ByVal iModified As Short, ByVal iDeleted As Short, ByVal iApproved As Short) As Boolean
        Dim LogRecord As New UserLog.UserLogRecord
        Try
            LogRecord.IsRecord = False
            LogRecord.UserID = ""
            LogRecord.LogDate = CurrentDate
            LogRecord.LogTime = CurrentTime_HHmmss
            LogRecord.MainMenu = iCurrentTask.MainMenu
            LogRecord.TaskID = iCurrentTask.TaskID
            LogRecord.ScreenName = iCurrentTask.ScreenName
            LogRecord.ChangeData = iChangeData
            LogRecord.CmdText = iCmdText
            LogRecord.Viewed = iViewed
            LogRecord.Created = iCreated
            LogRecord.Modified = iModified
            LogRecord.Deleted = iDeleted
            LogRecord.Approved = iApproved
            LogRecord.Status = "N"
            Save_Log = mDeclaration.UserLOGObj.Save_UserLog(LogRecord)
        Catch ex As Exception
            Save_Log = False
            MessageBox.Show(ex.Message, "LANRERO-Save_Log", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Identical to Save_Log except the record carries the given iUserID; errors show under the
    ''' same Save_Log caption.
    ''' </summary>
    Public Shared Function Save_Log_Login(ByVal iUserID As String, ByVal iCurrentTask As TaskRecord, ByVal iChangeData As String, ByVal iCmdText As String, ByVal iViewed As Short, ByVal iCreated As Short, ByVal iModified As Short, ByVal iDeleted As Short, ByVal iApproved As Short) As Boolean
        Dim LogRecord As New UserLog.UserLogRecord
        Try
            LogRecord.IsRecord = False
            LogRecord.UserID = iUserID
            LogRecord.LogDate = CurrentDate
            LogRecord.LogTime = CurrentTime_HHmmss
            LogRecord.MainMenu = iCurrentTask.MainMenu
            LogRecord.TaskID = iCurrentTask.TaskID
            LogRecord.ScreenName = iCurrentTask.ScreenName
            LogRecord.ChangeData = iChangeData
            LogRecord.CmdText = iCmdText
            LogRecord.Viewed = iViewed
            LogRecord.Created = iCreated
            LogRecord.Modified = iModified
            LogRecord.Deleted = iDeleted
            LogRecord.Approved = iApproved
            LogRecord.Status = "N"
            Save_Log_Login = mDeclaration.UserLOGObj.Save_UserLog(LogRecord)
        Catch ex As Exception
            Save_Log_Login = False
            MessageBox.Show(ex.Message, "LANRERO-Save_Log", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

#Region "Message Permission"

    ''' <summary>
    ''' Shows a modal exclamation box whose language follows Thai_Version.
    ''' </summary>
    Public Shared Sub Show_MSG_Permission()
        If Thai_Version Then
            MessageBox.Show("คุณไม่มีสิทธิ์เข้าใช้งานในโหมดนี้.!!!", "MSG-Permission", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            MessageBox.Show("You might not have permission to use.!!!", "MSG-Permission", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

#End Region

End Class
