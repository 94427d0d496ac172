<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDRTest
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtConnStr = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.txtOutput = New System.Windows.Forms.TextBox()
        Me.btnToggleTest = New System.Windows.Forms.Button()
        Me.txtTimerInterval = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtLastID = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtLastTranDate = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtLastServer = New System.Windows.Forms.TextBox()
        Me.lvwOutput = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDataLength = New System.Windows.Forms.TextBox()
        Me.chkMassUpdate = New System.Windows.Forms.CheckBox()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnClearAllPools = New System.Windows.Forms.Button()
        Me.btnRead = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtConnStr
        '
        Me.txtConnStr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtConnStr.Location = New System.Drawing.Point(149, 7)
        Me.txtConnStr.Margin = New System.Windows.Forms.Padding(4)
        Me.txtConnStr.Name = "txtConnStr"
        Me.txtConnStr.Size = New System.Drawing.Size(676, 22)
        Me.txtConnStr.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 17)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Connection String:"
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(20, 39)
        Me.btnTest.Margin = New System.Windows.Forms.Padding(4)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(148, 28)
        Me.btnTest.TabIndex = 2
        Me.btnTest.Text = "Test Connection"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'txtOutput
        '
        Me.txtOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOutput.BackColor = System.Drawing.SystemColors.Control
        Me.txtOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOutput.Location = New System.Drawing.Point(16, 133)
        Me.txtOutput.Margin = New System.Windows.Forms.Padding(4)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.Size = New System.Drawing.Size(810, 22)
        Me.txtOutput.TabIndex = 3
        '
        'btnToggleTest
        '
        Me.btnToggleTest.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnToggleTest.Location = New System.Drawing.Point(303, 39)
        Me.btnToggleTest.Margin = New System.Windows.Forms.Padding(4)
        Me.btnToggleTest.Name = "btnToggleTest"
        Me.btnToggleTest.Size = New System.Drawing.Size(257, 28)
        Me.btnToggleTest.TabIndex = 4
        Me.btnToggleTest.Text = "StartTest"
        Me.btnToggleTest.UseVisualStyleBackColor = True
        '
        'txtTimerInterval
        '
        Me.txtTimerInterval.Location = New System.Drawing.Point(152, 90)
        Me.txtTimerInterval.Margin = New System.Windows.Forms.Padding(4)
        Me.txtTimerInterval.Name = "txtTimerInterval"
        Me.txtTimerInterval.Size = New System.Drawing.Size(104, 22)
        Me.txtTimerInterval.TabIndex = 5
        Me.txtTimerInterval.Text = "1000"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 94)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 17)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Timer Interval (ms)"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 182)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 17)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Last ID Value:"
        '
        'txtLastID
        '
        Me.txtLastID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLastID.Location = New System.Drawing.Point(149, 178)
        Me.txtLastID.Margin = New System.Windows.Forms.Padding(4)
        Me.txtLastID.Name = "txtLastID"
        Me.txtLastID.Size = New System.Drawing.Size(676, 22)
        Me.txtLastID.TabIndex = 7
        Me.txtLastID.Text = "<none>"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 214)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 17)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Last Tran Date:"
        '
        'txtLastTranDate
        '
        Me.txtLastTranDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLastTranDate.Location = New System.Drawing.Point(149, 210)
        Me.txtLastTranDate.Margin = New System.Windows.Forms.Padding(4)
        Me.txtLastTranDate.Name = "txtLastTranDate"
        Me.txtLastTranDate.Size = New System.Drawing.Size(676, 22)
        Me.txtLastTranDate.TabIndex = 9
        Me.txtLastTranDate.Text = "<none>"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 246)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(119, 17)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Last Tran Server:"
        '
        'txtLastServer
        '
        Me.txtLastServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLastServer.Location = New System.Drawing.Point(149, 242)
        Me.txtLastServer.Margin = New System.Windows.Forms.Padding(4)
        Me.txtLastServer.Name = "txtLastServer"
        Me.txtLastServer.Size = New System.Drawing.Size(676, 22)
        Me.txtLastServer.TabIndex = 11
        Me.txtLastServer.Text = "<none>"
        '
        'lvwOutput
        '
        Me.lvwOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwOutput.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvwOutput.Location = New System.Drawing.Point(16, 274)
        Me.lvwOutput.Margin = New System.Windows.Forms.Padding(4)
        Me.lvwOutput.Name = "lvwOutput"
        Me.lvwOutput.Size = New System.Drawing.Size(809, 429)
        Me.lvwOutput.TabIndex = 13
        Me.lvwOutput.UseCompatibleStateImageBehavior = False
        Me.lvwOutput.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "EventTime"
        Me.ColumnHeader1.Width = 142
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Event"
        Me.ColumnHeader2.Width = 411
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(265, 94)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 17)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Data Length:"
        '
        'txtDataLength
        '
        Me.txtDataLength.Location = New System.Drawing.Point(365, 90)
        Me.txtDataLength.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDataLength.Name = "txtDataLength"
        Me.txtDataLength.Size = New System.Drawing.Size(117, 22)
        Me.txtDataLength.TabIndex = 14
        Me.txtDataLength.Text = "1000"
        '
        'chkMassUpdate
        '
        Me.chkMassUpdate.AutoSize = True
        Me.chkMassUpdate.Location = New System.Drawing.Point(544, 92)
        Me.chkMassUpdate.Margin = New System.Windows.Forms.Padding(4)
        Me.chkMassUpdate.Name = "chkMassUpdate"
        Me.chkMassUpdate.Size = New System.Drawing.Size(162, 21)
        Me.chkMassUpdate.TabIndex = 16
        Me.chkMassUpdate.Text = "Include Mass Update"
        Me.chkMassUpdate.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(664, 39)
        Me.btnClear.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(163, 28)
        Me.btnClear.TabIndex = 17
        Me.btnClear.Text = "Clear Event List"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnClearAllPools
        '
        Me.btnClearAllPools.Location = New System.Drawing.Point(176, 39)
        Me.btnClearAllPools.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClearAllPools.Name = "btnClearAllPools"
        Me.btnClearAllPools.Size = New System.Drawing.Size(119, 28)
        Me.btnClearAllPools.TabIndex = 18
        Me.btnClearAllPools.Text = "Clear All Pools"
        Me.btnClearAllPools.UseVisualStyleBackColor = True
        '
        'btnRead
        '
        Me.btnRead.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRead.Location = New System.Drawing.Point(568, 39)
        Me.btnRead.Margin = New System.Windows.Forms.Padding(4)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(88, 28)
        Me.btnRead.TabIndex = 19
        Me.btnRead.Text = "Read"
        Me.btnRead.UseVisualStyleBackColor = True
        '
        'frmDRTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(842, 719)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.btnClearAllPools)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.chkMassUpdate)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtDataLength)
        Me.Controls.Add(Me.lvwOutput)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtLastServer)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtLastTranDate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtLastID)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtTimerInterval)
        Me.Controls.Add(Me.btnToggleTest)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtConnStr)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmDRTest"
        Me.Text = "DR Tester v1.1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtConnStr As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents btnToggleTest As System.Windows.Forms.Button
    Friend WithEvents txtTimerInterval As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtLastID As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtLastTranDate As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtLastServer As System.Windows.Forms.TextBox
    Friend WithEvents lvwOutput As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtDataLength As System.Windows.Forms.TextBox
    Friend WithEvents chkMassUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnClearAllPools As System.Windows.Forms.Button
    Friend WithEvents btnRead As System.Windows.Forms.Button
End Class
