Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports NUnit.Framework

''' <summary>
''' Drives the default instance of frmDRTest, which bgDB.Progress writes to, on one STA thread;
''' the server jobs run against the SQL Server stand-in of stubs/ on a port of their own.
''' </summary>
<TestFixture, Apartment(ApartmentState.STA)>
Public Class FormTests
    Private Const ConnStr = "Data Source=localhost,14330;User ID=drtest;Password=drtest"
    Private Server As SqlServerStandIn.TdsServer
    Private Form As frmDRTest

    <OneTimeSetUp> Public Sub StartServer()
        Server = New SqlServerStandIn.TdsServer("SRVA", 14330)
        Server.Start()
    End Sub

    <OneTimeTearDown> Public Sub StopServer()
        Server.Stop()
    End Sub

    <SetUp> Public Sub ShowForm()
        Form = Global.DRTest.My.MyProject.Forms.frmDRTest
        Form.Show()
    End Sub

    <TearDown> Public Sub CloseForm()
        Global.DRTest.My.MyProject.Forms.frmDRTest = Nothing
    End Sub

    ''' <summary>Pumps messages until the condition holds and bgDB's worker has finished.</summary>
    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim worker = CType(GetType(bgDB).GetField("_bw", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), System.ComponentModel.BackgroundWorker)
        Dim deadline = Date.Now.AddSeconds(30)
        Do Until (condition() AndAlso Not worker.IsBusy) OrElse Date.Now > deadline
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Assert.That(condition(), "timed out")
    End Sub

    Private Function Events() As String()
        Return (From item As ListViewItem In Form.lvwOutput.Items Select item.SubItems(1).Text).ToArray()
    End Function

    <Test> Public Sub ClearEventListEmptiesTheList()
        Form.LogEvent("A", "Inf")
        Form.LogEvent("B", "Err")
        Form.btnClear.PerformClick()
        Assert.That(Form.lvwOutput.Items.Count, [Is].EqualTo(0))
    End Sub

    <Test> Public Sub StartAndStopTest()
        Dim timer = CType(GetType(frmDRTest).GetField("_MainTimer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), Windows.Forms.Timer)
        Form.txtTimerInterval.Text = "60000"
        Form.btnToggleTest.PerformClick()
        Assert.That(timer.Enabled AndAlso timer.Interval = 60000)
        Assert.That(Form.btnToggleTest.Text, [Is].EqualTo("Stop Test"))
        Assert.That(Form.txtOutput.Text, [Is].EqualTo("Test Started"))
        Form.btnToggleTest.PerformClick()
        Assert.That(timer.Enabled, [Is].False)
        Assert.That(Form.btnToggleTest.Text, [Is].EqualTo("Start Test"))
        Assert.That(Events(), [Is].EqualTo({"Test Stopped", "Test Started"}))
        ' Editing the connection string stops a running test.
        Form.btnToggleTest.PerformClick()
        Form.txtConnStr.Text &= ";"
        Assert.That(timer.Enabled, [Is].False)
        Assert.That(Form.btnToggleTest.Text, [Is].EqualTo("Start Test"))
        Assert.That(Events()(0), [Is].EqualTo("Test Stopped"))
        ' An interval that is not a whole number above zero does not start the test.
        Form.txtTimerInterval.Text = "0"
        Form.btnToggleTest.PerformClick()
        Assert.That(timer.Enabled, [Is].False)
        Assert.That(Form.btnToggleTest.Text, [Is].EqualTo("Start Test"))
        Assert.That(Form.txtOutput.Text, Does.StartWith("Timer Interval"))
    End Sub

    <Test> Public Sub RepeatedEventsAreCountedNotAdded()
        Form.LogEvent("X", "Inf")
        Form.LogEvent("X", "Inf")
        Assert.That(Form.txtOutput.Text, [Is].EqualTo("(1) X"))
        Form.LogEvent("X", "Inf")
        Assert.That(Form.txtOutput.Text, [Is].EqualTo("(2) X"))
        Assert.That(Events(), [Is].EqualTo({"X"}))
        Form.LogEvent("X", "Err")
        Form.LogEvent("Y", "Inf")
        Assert.That(Events(), [Is].EqualTo({"Y", "X", "X"}))
        Assert.That(Form.txtOutput.Text, [Is].EqualTo("Y"))
    End Sub

    <Test> Public Sub GetConnStrSetsTimeoutNameAndReadIntent()
        Dim write As New SqlConnectionStringBuilder(bgDB.GetConnStr(ConnStr))
        Dim read As New SqlConnectionStringBuilder(bgDB.GetConnStr(ConnStr, True))
        Assert.That(write.ConnectTimeout, [Is].EqualTo(7))
        Assert.That(write.ApplicationName, [Is].EqualTo("DRTest"))
        Assert.That(write.ApplicationIntent, [Is].EqualTo(ApplicationIntent.ReadWrite))
        Assert.That(read.ApplicationIntent, [Is].EqualTo(ApplicationIntent.ReadOnly))
        Assert.That(read.DataSource, [Is].EqualTo("localhost,14330"))
    End Sub

    <Test> Public Sub TestConnectionLogsTheServerOrAnError()
        Form.txtConnStr.Text = ConnStr
        Form.btnTest.PerformClick()
        WaitFor(Function() Form.lvwOutput.Items.Count = 1)
        Assert.That(Events(), [Is].EqualTo({"Connection Successful to SRVA"}))
        Form.txtConnStr.Text = "Data Source=localhost,14339;User ID=drtest;Password=drtest"
        Form.btnTest.PerformClick()
        WaitFor(Function() Form.lvwOutput.Items.Count = 2)
        Dim lastErr = GetType(frmDRTest).GetField("LastEventTextErr", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
        Assert.That(Events()(0), [Is].EqualTo(lastErr).And.Not.Empty)
        ' A connection string that does not parse is logged as an error too.
        Form.txtConnStr.Text = "Data Source=localhost,14330;Usr ID=drtest"
        Form.btnTest.PerformClick()
        WaitFor(Function() Form.lvwOutput.Items.Count = 3)
        Assert.That(Events()(0), Does.Contain("usr id"))
    End Sub

    <Test> Public Sub StartTestRunsFillTheLastTransaction()
        Form.txtConnStr.Text = ConnStr
        Form.txtTimerInterval.Text = "500"
        Form.btnToggleTest.PerformClick()
        WaitFor(Function() Form.txtLastID.Text <> "<none>")
        Dim firstID = CInt(Form.txtLastID.Text)
        WaitFor(Function() Form.txtLastID.Text <> CStr(firstID))
        Assert.That(Form.txtLastID.Text, [Is].EqualTo(CStr(firstID + 1)))
        Form.btnToggleTest.PerformClick()
        WaitFor(Function() True)
        Assert.That(Form.txtLastServer.Text, [Is].EqualTo("SRVA"))
        Assert.That(CDate(Form.txtLastTranDate.Text), [Is].EqualTo(Date.Now).Within(TimeSpan.FromSeconds(5)))
        Assert.That(Events(), [Is].EqualTo({"Test Stopped", "Test Started"}))
        ' A Data Length that is not a whole number stops a running test.
        Form.btnToggleTest.PerformClick()
        Form.txtDataLength.Text = ""
        WaitFor(Function() Form.btnToggleTest.Text = "Start Test")
        Assert.That(Events()(0), Does.StartWith("Test Stopped: Data Length"))
    End Sub

    <Test> Public Sub StartTestReportsDataLossDowntimeAndServerChange()
        bgDB.RunCommand(ConnStr, "-5", "OLDSRV", Date.Now.AddSeconds(-60).ToString(), 10, True)
        WaitFor(Function() Form.txtLastServer.Text = "SRVA")
        Dim events = Me.Events()
        Assert.That(events.Length, [Is].EqualTo(3))
        Assert.That(events(2), [Is].EqualTo("Data Loss: Last ID: -5 Current ID: " & Form.txtLastID.Text))
        Assert.That(events(1), Does.Match("^Downtime detected: 6[01] seconds$"))
        Assert.That(events(0), [Is].EqualTo("Server change: Last Server: OLDSRV Current Server: SRVA"))
        ' The boxes now hold the last transaction, so the next run is clean.
        bgDB.RunCommand(ConnStr, Form.txtLastID.Text, Form.txtLastServer.Text, Form.txtLastTranDate.Text, 10, False)
        WaitFor(Function() Form.txtOutput.Text = "Running")
        Assert.That(Me.Events().Length, [Is].EqualTo(3))
        ' A call while an insert runs is dropped, and leaves the running checks alone.
        Dim id = CInt(Form.txtLastID.Text)
        bgDB.RunCommand(ConnStr, Form.txtLastID.Text, Form.txtLastServer.Text, Form.txtLastTranDate.Text, 10, False)
        bgDB.RunCommand(ConnStr, "-5", "OLDSRV", Date.Now.AddSeconds(-60).ToString(), 10, False)
        WaitFor(Function() Form.txtLastID.Text <> CStr(id))
        Assert.That(Form.txtLastID.Text, [Is].EqualTo(CStr(id + 1)))
        Assert.That(Me.Events().Length, [Is].EqualTo(3))
    End Sub

    <Test> Public Sub ReadLogsTheNewestRow()
        bgDB.RunCommand(ConnStr, "<none>", "<none>", "<none>", 5, False)
        WaitFor(Function() Form.txtLastID.Text <> "<none>")
        Form.txtConnStr.Text = ConnStr
        Form.btnRead.PerformClick()
        WaitFor(Function() Form.lvwOutput.Items.Count = 1)
        Dim id = Form.txtLastID.Text
        Assert.That(Events(), [Is].EqualTo({"Last ID entered is " & id & " Read ID Value is " & id & " command ran on server SRVA"}))
    End Sub
End Class
