Public Class frmDRTest
    Private WithEvents MainTimer As New System.Windows.Forms.Timer
    Private LastEventTextInf As String = ""
    Private LastEventTextErr As String = ""
    Private LastEventCount As Integer = 0

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        txtConnStr.DataBindings.Add("Text", My.Settings, "ConnString")
    End Sub

    Sub LogEvent(ByVal InText As String, ByVal Type As String) 'Types: Inf, Err
        Dim NewTime As String = DateTime.Now.ToString("h:mm:ss")
        Dim lvwItem As New System.Windows.Forms.ListViewItem(NewTime)

        ' And binds tighter than Or, so a repeat is the same text as the last event of the same
        ' type. Logging "X" three times adds one row, then shows "(1) X" and "(2) X".
        If InText = LastEventTextInf And Type = "Inf" Or InText = LastEventTextErr And Type = "Err" Then
            LastEventCount = LastEventCount + 1
            txtOutput.Text = "(" & LastEventCount & ") " & InText
        Else
            ' Reset so the next repeat shows as (1).
            LastEventCount = 0
            If Type = "Err" Then LastEventTextErr = InText
            If Type = "Inf" Then LastEventTextInf = InText
            lvwItem.SubItems.Add(InText)
            lvwOutput.Items.Insert(0, lvwItem)
            txtOutput.Text = InText
        End If
        Application.DoEvents()
    End Sub
    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        bgDB.TestConnection(txtConnStr.Text)
    End Sub

    Private Sub btnToggleTest_Click(sender As Object, e As EventArgs) Handles btnToggleTest.Click
        If Not MainTimer.Enabled Then
            ' The text must be a whole number above zero, or the test does not start.
            Dim Interval As Integer
            If Not Integer.TryParse(txtTimerInterval.Text, Interval) OrElse Interval < 1 Then
                LogEvent("Timer Interval must be a whole number above zero", "Err")
                Exit Sub
            End If
            MainTimer.Interval = Interval
            MainTimer.Start()
            LogEvent("Test Started", "Inf")
            btnToggleTest.Text = "Stop Test"
        Else
            LogEvent("Test Stopped", "Inf")
            MainTimer.Stop()
            btnToggleTest.Text = "Start Test"
        End If
    End Sub

    Sub MainTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MainTimer.Tick
        ' Stopped during the run so ticks cannot pile up, including through DoEvents in LogEvent.
        ' The next interval counts from the end of the run. A Data Length that is not a whole
        ' number stops the test.
        MainTimer.Stop()
        Dim DataLength As Integer
        If Not Integer.TryParse(txtDataLength.Text, DataLength) Then
            btnToggleTest.Text = "Start Test"
            LogEvent("Test Stopped: Data Length must be a whole number", "Err")
            Exit Sub
        End If
        bgDB.RunCommand(txtConnStr.Text, txtLastID.Text, txtLastServer.Text, txtLastTranDate.Text, DataLength, chkMassUpdate.Checked)
        MainTimer.Start()
    End Sub

    ''' <summary>
    ''' Editing the connection string stops a running test.
    ''' </summary>
    Private Sub txtConnStr_TextChanged(sender As Object, e As EventArgs) Handles txtConnStr.TextChanged
        If MainTimer.Enabled Then
            LogEvent("Test Stopped", "Inf")
            MainTimer.Stop()
            btnToggleTest.Text = "Start Test"
        End If
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        lvwOutput.Items.Clear()
    End Sub

    Private Sub btnClearAllPools_Click(sender As Object, e As EventArgs) Handles btnClearAllPools.Click
        bgDB.ClearAllPools()
    End Sub

    Private Sub btnRead_Click(sender As Object, e As EventArgs) Handles btnRead.Click
        bgDB.ReadNow(txtConnStr.Text)
    End Sub
End Class
