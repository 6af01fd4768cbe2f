''' <summary>
''' Closing of periods, as frmSmartGenerate's EndPeriod step runs it.
''' </summary>
Public Class EndPeriodBL
    ''' <summary>
    ''' Closes each period that Transac.Select_EndPeriod lists, oldest first, one progress step a
    ''' period, then records the latest closed one as LastEndPeriod. With nothing to close,
    ''' LastEndPeriod stays as given. Returns False when recording it fails.
    ''' </summary>
    Public Shared Function EndPeriod_Transaction_New(ByVal progress As ProgressBar, ByVal label As Label, ByVal LastEndPeriodDate As String) As Boolean
        Dim periods As DataTable = New Transac().Select_EndPeriod(New DataSet).Tables("Period")
        Dim data As New EndPeriod
        Dim lastPeriod As String = LastEndPeriodDate
        progress.Maximum = periods.Rows.Count
        progress.Value = 0
        label.Visible = True
        For Each row As DataRow In periods.Rows
            lastPeriod = CV.String(row("Period"))
            label.Text = "End period " & lastPeriod
            label.Update()
            data.Close_Period(lastPeriod)
            progress.Value += 1
            progress.Update()
        Next
        If lastPeriod = LastEndPeriodDate Then Return True
        Return data.Save_SystemConf_LastEndPeriod(lastPeriod)
    End Function
End Class
