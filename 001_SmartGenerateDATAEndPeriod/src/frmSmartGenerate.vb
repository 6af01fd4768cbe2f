''' <summary>
''' Runs one unattended batch job and then closes. On load it reads the encrypted connection string
''' from DBConnect.ini in the startup folder, opens the shared database connection, logs the
''' connection and starts Timer1. On the seventh counted tick it runs CallCard once. CallCard
''' rebuilds order history from the customer, invoice date, item line and stock count tables, then
''' writes per-customer averages back. The application then exits. StartExported keeps the job from
''' running twice, and FormClosing closes the shared DBObj connection; the end-period, accumulate
''' and special free item routines are not reached from this load-and-timer path.
''' </summary>
Public Class frmSmartGenerate
    Inherits System.Windows.Forms.Form
    Private _GroupID As String
    Private _TaskID As String
    Private GroupPermissionObj As GroupPermission
    Private rGroupPermission As GroupPermission.GroupPermissionRecord
    Private EndPeriodObj As EndPeriod
    Private GenerateDataObj As GenerateData = New GenerateData
    ''' <summary>
    ''' Counts timer ticks until the job starts; the value 7 starts it.
    ''' </summary>
    Private Count_Time_Report As Short = 0
    Private Count_Time_Exit As Short = 0
    ''' <summary>
    ''' Set to True before the job starts, so any later tick returns at once and the job runs only
    ''' once per run.
    ''' </summary>
    Private StartExported As Boolean = False

    Friend WriteOnly Property GroupID() As String
        Set(ByVal Value As String)
            _GroupID = Value
        End Set
    End Property

    Friend WriteOnly Property TaskID() As String
        Set(ByVal Value As String)
            _TaskID = Value
        End Set
    End Property
    Private Sub frmSmartGenerate_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any error while closing the connection is swallowed, so closing the form cannot fail on
        ' it.
        Try
            DBObj.Close_Connection()
        Catch ex As Exception

        End Try

    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor.Current = Cursors.WaitCursor
        ' Order matters here: Read_DBConnection sets the shared ConnectionString and DB_DRIVER
        ' before Login_Database creates the Database object. Only the login result decides whether
        ' the timer starts or the application exits.
        GET_CALENDAR_TYPE()

        Read_DBConnection()

        If Login_Database() Then
            Threading.Thread.Sleep(1000)
            Timer1.Start()
        Else
            Application.Exit()
        End If

        Cursor.Current = Cursors.Default

    End Sub

    Private Sub Read_InterfaceINI()
        Dim oINIFile As clsReadWriteINI
        Try
            oINIFile = New clsReadWriteINI
            oINIFile.FileName = Application.StartupPath & "\Interface.ini"
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Read_InterfaceINI", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads ConnStrDB from the Connection section and returns False if it is empty. Otherwise it
    ''' decrypts the value with Rijndael.Decrypt and splits it on semicolons. DB_DRIVER comes from
    ''' the entry beginning with DRIVER in any letter case; for example "DRIVER={SQL
    ''' Server};SERVER=x" gives "SQL Server". The MySQL check comes first, and DB_DRIVER is left
    ''' unchanged when neither text matches.
    ''' </summary>
    Private Function Read_DBConnection() As Boolean
        Try
            Dim oINIFile As clsReadWriteINI
            oINIFile = New clsReadWriteINI
            oINIFile.FileName = Application.StartupPath & "\DBConnect.ini"
            Dim Tmp_ConnStrDB As String = oINIFile.ReadINIFile("Connection", "ConnStrDB")
            If Tmp_ConnStrDB = "" Then
                Return False
            End If
            Dim DecryptedConnStr As String = Rijndael.Decrypt(Tmp_ConnStrDB)
            ConnectionString = DecryptedConnStr
            Dim ArrayConnStr As String() = ConnectionString.Split(";"c)
            For Each Item As String In ArrayConnStr
                If Item.ToUpper.StartsWith("DRIVER") Then
                    If Item.Contains("MySQL ODBC") Then
                        DB_DRIVER = "MySQL ODBC"
                    ElseIf Item.Contains("SQL Server") Then
                        DB_DRIVER = "SQL Server"
                    End If
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("Can not read Connection String" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Private Function Read_DBConnection_Ixlemex() As Boolean

    End Function

    ''' <summary>
    ''' Replaces the shared DBObj and opens it. On a live connection it creates UserLOGObj and saves
    ''' a login entry under "appadmin" for CurrentTask. An exception shows a message and returns
    ''' False, which makes Form1_Load exit the application.
    ''' </summary>
    Private Function Login_Database() As Boolean

        Try

            DBObj = New Database ' เพื่อเปิด  connection

            DBObj.Open_Connection() ' ให้ connection มีค่าเป็น True

            If DBObj.Exist_Connection Then

                UserLOGObj = New UserLog

                Save_Log_Login("appadmin", CurrentTask, "", "Connect Database", 1, 0, 0, 0, 0)

            End If

            Return DBObj.Exist_Connection

        Catch ex As Exception

            MessageBox.Show(ex.Message, "Login", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            If Timer1.Enabled Then
                If StartExported = True Then
                    Exit Sub
                End If
                ' Only ticks before the job starts are counted, so the job begins on the seventh
                ' tick after Timer1.Start.
                Count_Time_Report += 1
                If Count_Time_Report = 7 Then
                    StartExported = True

                    '----------------------CallCard-----------------------------
                    PictureBox1.Visible = True
                    PictureBox1.Update()

                    ' The job blocks the UI thread, so Update forces the label to repaint before
                    ' and after it.
                    lblFinshed.Text += "CallCard:" & vbCrLf & " Started=" & Now()

                    lblFinshed.Update()
                    ' An empty group code and NumOrder 4 average each customer over at most the
                    ' first four distinct invoice dates.
                    CallCard("", 4, pgbWorking)
                    lblFinshed.Text += "  Finshed=" & Now() & vbCrLf
                    lblFinshed.Update()
                    '-----------------------------------------------------------------

                    PictureBox1.Visible = False
                    Threading.Thread.Sleep(1000)
                    ' After the job, and also after any error below, the timer stops and the
                    ' application exits, so the process never stays open.
                    Timer1.Stop()

                    Application.Exit()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CallCard", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Timer1.Stop()
            Application.Exit()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the last end-period date from system configuration. It passes that date, with
    ''' pgbWorking and lblWorking for progress, to EndPeriodBL.EndPeriod_Transaction_New and returns
    ''' the result. On an exception it shows a message and returns False; the cursor is restored in
    ''' Finally.
    ''' </summary>
    Private Function EndPeriod_Ixlemex() As Boolean
        Dim LastEndPeriodDate As String
        Dim rtn As Boolean = False
        EndPeriodObj = New EndPeriod
        Cursor.Current = Cursors.WaitCursor
        Try
            LastEndPeriodDate = EndPeriodObj.Get_SystemConf_LastEndPeriod

            rtn = EndPeriodBL.EndPeriod_Transaction_New(pgbWorking, lblWorking, LastEndPeriodDate)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "EndPeriod", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor.Current = Cursors.Default
        End Try
        Return rtn

    End Function

    ''' <summary>
    ''' All four source tables (dtCust, dtDate, dtItem, dtStock) are loaded into one DataSet before
    ''' processing. Each is then narrowed per customer and per date by changing the RowFilter on its
    ''' default view.
    ''' </summary>
    Private Function CallCard(ByVal iGroupCode As String, ByVal NumOrder As Short, ByRef progress As System.Windows.Forms.ProgressBar) As Int16

        Dim NumCall As Int16
        Dim SumPrice As Double
        Dim myDataSet As New DataSet

        Dim LastInvdate As String
        Dim myDataRow As DataRow
        Dim myDataRowView As DataRowView
        Dim r_myDataRowView As DataRowView
        Dim myDataRowView_r_Doc As DataRowView
        Dim myDataView As DataView
        Dim myDataView_Doc As DataView
        Dim myDataView_r_Doc As DataView

        Dim SumQty_Doc As Int16 = 0 ' จำนวน order ของแต่ละเอกสาร
        Dim SumDoc As Int16 = 0
        Dim NumCustItem As Int16 = 0

        Dim NumUpdateCustItem As Integer = 0

        GenerateDataObj.GetCustomer(myDataSet)

        GenerateDataObj.GetDocDate(myDataSet)
        myDataView = myDataSet.Tables("dtDate").DefaultView

        GenerateDataObj.GetItem(myDataSet)

        myDataView_Doc = myDataSet.Tables("dtItem").DefaultView


        GenerateDataObj.GetStock(myDataSet)

        myDataView_r_Doc = myDataSet.Tables("dtStock").DefaultView

        Try

            ' TransHis
            progress.Maximum = myDataSet.Tables("dtCust").Rows.Count
            ' One progress step per customer.
            progress.Value = 0
            progress.Update()


            ' Both history tables are cleared before the loop, so every run rebuilds history from
            ' scratch.
            GenerateDataObj.DeleteOrderHistory()
            GenerateDataObj.DeleteOrderHistory_del()

            For Each myDataRow In myDataSet.Tables("dtCust").Rows
                myDataView.RowFilter = "CustNo = " & CSQ(myDataRow("CustNo"))
                ' Counters are reset per customer, so averages never mix customers.
                NumCall = 0
                NumCustItem = 0
                SumQty_Doc = 0
                SumPrice = 0
                LastInvdate = ""
                For Each myDataRowView In myDataView
                    ' Only the first NumOrder distinct invoice dates, in dtDate's row order, feed
                    ' the averages: the loop ends at the first row of the next date.
                    If NumCall = NumOrder AndAlso LastInvdate <> myDataRowView("InvDate") Then
                        Exit For 'เอาออก ไม่งั้น จะข้ามไป  ดึง CustNo คนที่สอง
                    End If
                    '-------------------------------------------
                    ' SumNetTotal > 0 แสดงว่า ผปก  เข้าเยี่ยมลูกค้า
                    ' เป็นจำนวน น้อยกว่า  = จำนวน item จะได้ว่า จำนวน วันได้  item เท่าไร
                    '
                    'โยน  detail ของสินค้าแต่ละวันลง Dataview (myDataView_Doc)
                    'เอา DataRow (Date)
                    If myDataRowView("SumNetTotal") > 0 Then
                        ' Item lines match on SalesNo, CustNo and a DocDate equal to this invoice
                        ' date. Every matching line is added to history and counted in SumQty_Doc.
                        myDataView_Doc.RowFilter = " SalesNo = " & CSQ(myDataRowView("SalesNo")) & " And CustNo = " & CSQ(myDataRow("CustNo")) & " And DocDate = " & CSQ(myDataRowView("InvDate"))

                        For Each r_myDataRowView In myDataView_Doc
                            GenerateDataObj.AddOrderHistory(r_myDataRowView)

                            SumQty_Doc = SumQty_Doc + 1
                        Next
                    End If

                    ' Stock counts taken on the same date are merged in next. When
                    ' UpdateOrderHistory returns 0, the stock row is added through
                    ' AddOrderHistory_Stock and counted; a nonzero return adds nothing to
                    ' SumQty_Doc.
                    myDataView_r_Doc.RowFilter = "CustNo = " & CSQ(myDataRow("CustNo")) & " And CountDate = " & CSQ(myDataRowView("InvDate"))
                    For Each myDataRowView_r_Doc In myDataView_r_Doc

                        NumUpdateCustItem = GenerateDataObj.UpdateOrderHistory(myDataRowView_r_Doc)

                        If NumUpdateCustItem = 0 Then
                            GenerateDataObj.AddOrderHistory_Stock(myDataRowView_r_Doc)

                            SumQty_Doc = SumQty_Doc + 1
                        End If
                    Next

                    ' NumCustItem, the divisor below, counts only date rows with a positive total
                    ' that had at least one item line.
                    If myDataRowView("SumNetTotal") > 0 AndAlso myDataView_Doc.Count > 0 Then
                        NumCustItem = NumCustItem + 1
                    End If

                    ' SumPrice adds the total of every visited date row, including rows not
                    ' counted in NumCustItem.
                    SumPrice = SumPrice + myDataRowView("SumNetTotal")
                    'use docdate because on same day, it can have two documents.
                    If LastInvdate <> myDataRowView("InvDate") Then
                        NumCall = NumCall + 1
                        LastInvdate = myDataRowView("InvDate")
                    End If

                Next

                'use number of CustItem for cal doc
                If NumCustItem > 0 Then
                    ' Integer division truncates. For example, SumQty_Doc 10 and NumCustItem 3
                    ' give SumDoc 3, and a SumPrice of 900 becomes 300.
                    SumDoc = SumQty_Doc \ NumCustItem
                    SumPrice = SumPrice / NumCustItem
                Else
                    ' A customer with no qualifying date row, including one with no dates at all,
                    ' gets zeros.
                    SumDoc = 0
                    SumPrice = 0
                End If

                GenerateDataObj.UpateCustomer(SumDoc, SumPrice, myDataRow("CustNo"))
                progress.Value = progress.Value + 1
                progress.Update()
            Next


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The bar is reset whether or not the loop finished. An exception stops the remaining
            ' customers but is not rethrown, so Timer1_Tick still goes on to exit normally.
            progress.Value = 0
            progress.Update()
        End Try


    End Function
    Private Function Accumulate()
        ' Delegates customer accumulation to AccumulateBO, reporting on pgbWorking.
        AccumulateBO.Generate_Accumulate_by_Customer(pgbWorking)
    End Function


    ' ************************************************************************************
    ' ชื่อฟังก์ชั่น           :  SpecialFreeeItem
    ' วัตถุประสงค์           :  จัดการ order spical Freee item
    ' Modify ล่าสุดวันที่    :  08/02/2012  14.28
    ' ************************************************************************************
    Private Sub SpecialFreeeItem(ByVal ProgressBar1 As ProgressBar)
        ' A new ResultInfo is handed to End_Free_SpecialTarget together with the caller's progress
        ' bar. Errors are shown, and the cursor is restored in Finally.
        Dim Result As EndDailyBO.ResultInfo = New EndDailyBO.ResultInfo
        Cursor.Current = Cursors.WaitCursor
        Try
            EndDailyBO.End_Free_SpecialTarget(Result, ProgressBar1)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "btnEndDaily", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    Private Function EndPeriod() As Boolean

        Dim LastEndPeriodDate As String
        Dim rtn As Boolean = False
        EndPeriodObj = New EndPeriod
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Same sequence as EndPeriod_Ixlemex: it reads the last end-period date and runs
            ' EndPeriodBL.EndPeriod_Transaction_New with pgbWorking and lblWorking. It returns
            ' False if an exception occurs.
            LastEndPeriodDate = EndPeriodObj.Get_SystemConf_LastEndPeriod

            rtn = EndPeriodBL.EndPeriod_Transaction_New(pgbWorking, lblWorking, LastEndPeriodDate)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "EndPeriod", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor.Current = Cursors.Default
        End Try
        Return rtn

    End Function

    Private Sub lblFinshed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblFinshed.Click

    End Sub
End Class
