' Runs test commands against SQL Server on one background worker and reports each outcome to the
' form. TestConnection, RunCommand and ReadNow each build a WorkerArgs with a connection string
' from GetConnStr and start the worker. DoWork opens the connection, runs the command, and sends
' each result through ReportProgress as a copy of the shared LogEventArgs. Progress then writes
' those copies to the form's text boxes and log. Only one command runs at a time, since each start
' is refused while the worker is busy.
Imports System.Data.SqlClient

''' <summary>
''' Single shared instance across runs, so LastID, LastTranServer and LastTranDate carry from one
''' RunCommand to the next; the progress handler receives a copy of it.
''' </summary>
Public Module bgDB
    Private WithEvents bw As New ComponentModel.BackgroundWorker
    Dim lea As New LogEventArgs

    ''' <summary>
    ''' Without this, ReportProgress raises InvalidOperationException, and every result DoWork
    ''' produces goes through it.
    ''' </summary>
    Sub New()
        bw.WorkerReportsProgress = True
    End Sub

    ''' <summary>
    ''' Keeps the caller's settings but forces a 7-second connect timeout and an application name;
    ''' Read adds read-only intent, which only ReadNow asks for.
    ''' </summary>
    Public Function GetConnStr(inConnStr As String, Optional Read As Boolean = False)
        Dim scsb As New SqlClient.SqlConnectionStringBuilder
        Try
            scsb.ConnectionString = inConnStr
        Catch ex As ArgumentException
            ' Handed on as it is, so the worker fails to open it and logs the error.
            Return inConnStr
        End Try
        scsb.ConnectTimeout = 7
        scsb.ApplicationName = "DRTest"
        If Read Then
            scsb.ApplicationIntent = ApplicationIntent.ReadOnly
        End If
        Return scsb.ConnectionString
    End Function

    Public Sub TestConnection(inConnStr As String)
        Dim wa As New WorkerArgs
        wa.ConnStr = GetConnStr(inConnStr)
        wa.CmdText = "SELECT @@SERVERNAME AS Svr"
        wa.CmdType = "TestConnection"
        If bw.IsBusy Then
            MsgBox("Worker busy")
        Else
            bw.RunWorkerAsync(wa)
        End If
    End Sub

    Public Sub ClearAllPools()
        ' Empties every connection pool in this process, so the next Open makes a new connection
        ' instead of reusing a pooled one.
        SqlConnection.ClearAllPools()
        MsgBox("Done")
    End Sub

    Public Sub RunCommand(inConnStr As String, LastID As String, LastServer As String, LastTranDate As String, _
                          DataLength As Integer, MassUpdate As Boolean)
        ' When the worker is busy this call is dropped with no message, before it changes the
        ' shared state that the running worker reads.
        If bw.IsBusy Then Exit Sub
        lea.LastID = LastID
        lea.DataLength = DataLength
        lea.LastTranServer = LastServer
        ' Text that is not a date becomes the default Date, which DoWork treats as no earlier
        ' time, so the downtime check is skipped.
        If IsDate(LastTranDate) Then
            lea.LastTranDate = LastTranDate
        Else
            lea.LastTranDate = Nothing
        End If
        lea.MassUpdate = MassUpdate

        Dim wa As New WorkerArgs
        wa.ConnStr = GetConnStr(inConnStr)
        wa.CmdText = "transaction_insert"
        wa.CmdType = "RunCommand"
        bw.RunWorkerAsync(wa)
    End Sub

    Public Sub ReadNow(inConnStr As String)
        Dim wa As New WorkerArgs
        wa.ConnStr = GetConnStr(inConnStr, True)
        wa.CmdText = "transactions_read"
        wa.CmdType = "ReadNow"
        If bw.IsBusy Then
            MsgBox("Worker busy")
        Else
            bw.RunWorkerAsync(wa)
        End If
    End Sub

    Public Sub DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        ' Cleared on each run so an earlier message is not repeated; a new list rather than Clear
        ' leaves the lists held by earlier copies intact, since Copy shares the list reference.
        lea.Message = Nothing
        lea.Messages = New List(Of String)
        Dim args As WorkerArgs = e.Argument
        Try
            Using connection As New SqlConnection(args.ConnStr)
                Using command As New SqlCommand(args.CmdText, connection)
                    connection.Open()
                    ' Only the connection test sends plain SQL text; the other command texts are
                    ' stored procedure names.
                    If Not args.CmdType = "TestConnection" Then
                        command.CommandType = CommandType.StoredProcedure
                    End If
                    If args.CmdType = "RunCommand" Then
                        command.Parameters.AddWithValue("@DataLength", lea.DataLength)
                        command.Parameters.AddWithValue("@UpdateNum", lea.MassUpdate)
                        ' The procedure fills these three outputs, which are read only after
                        ' ExecuteNonQuery returns.
                        command.Parameters.Add("@ID", SqlDbType.Int).Direction = ParameterDirection.Output
                        command.Parameters.Add("@DateTime", SqlDbType.DateTime).Direction = ParameterDirection.Output
                        command.Parameters.Add("@Server", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                        command.ExecuteNonQuery()
                        lea.Log = True
                        'check for data loss
                        If Not lea.LastID = "<none>" AndAlso command.Parameters.Item("@ID").Value <> CInt(lea.LastID) + 1 Then
                            lea.Messages.Add("Data Loss: " & "Last ID: " & lea.LastID & " Current ID: " & command.Parameters.Item("@ID").Value)
                        End If
                        lea.LastID = command.Parameters.Item("@ID").Value
                        'check for downtime
                        If Not lea.LastTranDate = Nothing AndAlso DateDiff(DateInterval.Second, lea.LastTranDate, command.Parameters.Item("@DateTime").Value) > 5 Then
                            lea.Messages.Add("Downtime detected: " & DateDiff(DateInterval.Second, lea.LastTranDate, command.Parameters.Item("@DateTime").Value) & " seconds")
                        End If
                        lea.LastTranDate = command.Parameters.Item("@DateTime").Value
                        'check for server change
                        If Not lea.LastTranServer = "<none>" AndAlso command.Parameters.Item("@Server").Value <> lea.LastTranServer Then
                            lea.Messages.Add("Server change: " & "Last Server: " & lea.LastTranServer & " Current Server: " & command.Parameters.Item("@Server").Value)
                        End If
                        lea.LastTranServer = command.Parameters.Item("@Server").Value
                        lea.Type = "Inf"
                        lea.UpdateValues = True
                        ' One report per insert, carrying the updated last values back to the
                        ' form.
                        bw.ReportProgress(0, lea.Copy())
                    Else
                        'execute reader for read commands
                        Using reader As SqlDataReader = command.ExecuteReader()
                            ' Each returned row makes its own report.
                            Do While reader.Read()
                                If args.CmdType = "TestConnection" Then
                                    lea.Log = True
                                    lea.Message = "Connection Successful to " & reader.Item("Svr")
                                    lea.Type = "Inf"
                                    lea.UpdateValues = False
                                    bw.ReportProgress(0, lea.Copy())
                                Else
                                    lea.Log = True
                                    ' Pairs the worker's last inserted ID with the row's TranID
                                    ' and ServerName.
                                    lea.Message = "Last ID entered is " & lea.LastID & " Read ID Value is " & reader.Item("TranID") & _
                                        " command ran on server " & reader.Item("ServerName")
                                    lea.Type = "Inf"
                                    lea.UpdateValues = False
                                    bw.ReportProgress(0, lea.Copy())
                                End If

                            Loop
                        End Using
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, from opening the connection to reading the outputs, ends the run with
            ' one Err report; values already written to the shared instance before the failure
            ' stay.
            lea.Log = True
            lea.Message = ex.Message
            lea.Type = "Err"
            lea.UpdateValues = False
            bw.ReportProgress(0, lea.Copy())
        End Try
    End Sub

    Public Sub Progress(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bw.ProgressChanged
        ' This local shadows the module's shared instance, so the handler reads only the copy
        ' passed with the report.
        Dim lea As LogEventArgs = e.UserState
        If lea.UpdateValues Then
            frmDRTest.txtLastID.Text = lea.LastID
            frmDRTest.txtLastServer.Text = lea.LastTranServer
            frmDRTest.txtLastTranDate.Text = lea.LastTranDate
        End If
        If lea.Log Then
            If Not lea.Message = Nothing Then
                frmDRTest.LogEvent(lea.Message, lea.Type)
            End If
            For Each item As String In lea.Messages
                frmDRTest.LogEvent(item, lea.Type)
            Next
            ' A logged report with no message and no list entries, such as an insert that passed
            ' all three checks, switches the output box to Running if it is not already.
            If Not frmDRTest.txtOutput.Text = "Running" AndAlso lea.Message = Nothing AndAlso lea.Messages.Count = 0 Then
                frmDRTest.txtOutput.Text = "Running"
            End If
        Else
            ' Reports with Log set to False put their message in the output box instead of the
            ' log.
            frmDRTest.txtOutput.Text = lea.Message
        End If

    End Sub
End Module

''' <summary>
''' Carries both the worker's running state and each report's content; Log, UpdateValues, Message
''' and Type tell Progress what to show.
''' </summary>
Public Class LogEventArgs
    Public Log As Boolean
    Public UpdateValues As Boolean
    Public Message As String
    Public Messages As New List(Of String)
    Public Type As String
    Public LastID As String
    Public LastTranDate As Date
    Public LastTranServer As String
    Public DataLength As Integer
    Public MassUpdate As Boolean

    ''' <summary>
    ''' What the progress handler gets: it runs later, on the UI thread, while the worker goes on
    ''' changing the shared instance.
    ''' </summary>
    Public Function Copy() As LogEventArgs
        ' The copy is shallow, so it shares the Messages list with the instance it was copied
        ' from.
        Return MemberwiseClone()
    End Function
End Class

''' <summary>
''' CmdType picks DoWork's branch: TestConnection runs text through a reader, RunCommand calls the
''' insert procedure with parameters, and any other value reads through a procedure.
''' </summary>
Public Class WorkerArgs

    Public ConnStr As String
    Public CmdText As String
    Public CmdType As String
End Class
