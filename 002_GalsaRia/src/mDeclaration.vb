' Holds application-wide shared state: the SQL Server and user-log objects, the logged-in account,
' filter codes held in pairs of underscore and Lp_ fields, a from/to date pair kept as strings,
' report-format flags, exit-message switches, and an OLE DB connection and transaction for writing
' Excel workbooks. Values persist across forms until reassigned.
Option Strict Off
Option Explicit On
Imports GalsaRia.SQLServer
Imports GalsaRia.UserLog
Imports GalsaRia.UserAccount
Imports GalsaRia.UserManagement
Imports GalsaRia.AttrConfig
Imports GalsaRia.DataGridCtl
Imports GalsaRia.CountryCodeConfig
Imports GalsaRia.Precision
Imports System.Data.OleDb

Module mDeclaration

    Public p_Trans As Boolean = False
    Friend SQLServerObj As SQLServer
    Friend UserLOGObj As UserLog
    Friend _BrancCode As String
    Friend _GMCode As String
    Friend _MGRCode As String
    Friend _SupCode As String
    Friend _SalesCode As String
    Friend _ClassCode As String
    Friend _CatCode As String
    Friend _DocNo As String
    Friend _VanNo As String
    Public _CustCode As Char
    Public _RTypeCode As String
    Friend Lp_BranchCode As String
    Friend Lp_GMCode As String
    Friend Lp_MGRCode As String
    Friend Lp_SupCode As String
    Friend Lp_SalesCode As String
    Friend Lp_ClassCode As String
    Friend Lp_CatCode As String
    Friend Lp_DocNo As String
    Friend Lp_VanNo As String
    Friend Lp_CustCode As String
    Friend Lp_Refund As String
    Friend FDate As String
    Friend TDate As String
    Public ChooseRpt_Excel As Boolean
    Public ChooseRpt_PDF As Boolean
    Friend Use_Exit_Message As Boolean = True
    Friend Use_Exit_Message_Approved As Boolean = False
    ''' <summary>
    ''' Read by the security filter functions in mdlFunction; it must be assigned after login before
    ''' they run, or they fail and show an error box.
    ''' </summary>
    Friend Login_Account As UserAccountRecord

    'Create database for Export Data to Excel
    Public Const p_xlsstrConnection As String = _
                                            "Provider=Microsoft.Jet.OLEDB.4.0;Extended Properties=Excel 8.0;Data Source="
    ''' <summary>
    ''' Built from p_xlsstrConnection, which ends in Data Source= so a workbook path must be
    ''' appended before opening.
    ''' </summary>
    Public p_xlsConnection As OleDbConnection
    Public p_xlsTransaction As OleDbTransaction
    Public p_xlsTrans As Boolean = False
    Public Status_X As String

End Module
