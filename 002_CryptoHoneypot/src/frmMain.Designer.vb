<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnInstall = New System.Windows.Forms.Button()
        Me.btnUninstall = New System.Windows.Forms.Button()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.tmrServiceCheck = New System.Windows.Forms.Timer(Me.components)
        Me.lsvFileList = New System.Windows.Forms.ListView()
        Me.colFile = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colHash = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.grpService = New System.Windows.Forms.GroupBox()
        Me.grpNotifications = New System.Windows.Forms.GroupBox()
        Me.btnSaveMail = New System.Windows.Forms.Button()
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.txtFrom = New System.Windows.Forms.TextBox()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.btnSaveFiles = New System.Windows.Forms.Button()
        Me.grpService.SuspendLayout()
        Me.grpNotifications.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(12, 92)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(100, 23)
        Me.btnAdd.TabIndex = 5
        Me.btnAdd.Text = "Add File"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.Enabled = False
        Me.btnRemove.Location = New System.Drawing.Point(118, 92)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(100, 23)
        Me.btnRemove.TabIndex = 6
        Me.btnRemove.Text = "Remove Selected"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnInstall
        '
        Me.btnInstall.Enabled = False
        Me.btnInstall.Location = New System.Drawing.Point(6, 19)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(75, 23)
        Me.btnInstall.TabIndex = 1
        Me.btnInstall.Text = "Install"
        Me.btnInstall.UseVisualStyleBackColor = True
        '
        'btnUninstall
        '
        Me.btnUninstall.Enabled = False
        Me.btnUninstall.Location = New System.Drawing.Point(87, 19)
        Me.btnUninstall.Name = "btnUninstall"
        Me.btnUninstall.Size = New System.Drawing.Size(75, 23)
        Me.btnUninstall.TabIndex = 2
        Me.btnUninstall.Text = "Uninstall"
        Me.btnUninstall.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        Me.btnStart.Enabled = False
        Me.btnStart.Location = New System.Drawing.Point(168, 19)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(75, 23)
        Me.btnStart.TabIndex = 3
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.Enabled = False
        Me.btnStop.Location = New System.Drawing.Point(249, 19)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(75, 23)
        Me.btnStop.TabIndex = 4
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'tmrServiceCheck
        '
        Me.tmrServiceCheck.Enabled = True
        Me.tmrServiceCheck.Interval = 1000
        '
        'lsvFileList
        '
        Me.lsvFileList.CheckBoxes = True
        Me.lsvFileList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFile, Me.colHash})
        Me.lsvFileList.GridLines = True
        Me.lsvFileList.Location = New System.Drawing.Point(12, 121)
        Me.lsvFileList.Name = "lsvFileList"
        Me.lsvFileList.Size = New System.Drawing.Size(657, 164)
        Me.lsvFileList.TabIndex = 8
        Me.lsvFileList.UseCompatibleStateImageBehavior = False
        Me.lsvFileList.View = System.Windows.Forms.View.Details
        '
        'colFile
        '
        Me.colFile.Text = "File"
        Me.colFile.Width = 396
        '
        'colHash
        '
        Me.colHash.Text = "Hash"
        Me.colHash.Width = 236
        '
        'grpService
        '
        Me.grpService.Controls.Add(Me.btnInstall)
        Me.grpService.Controls.Add(Me.btnUninstall)
        Me.grpService.Controls.Add(Me.btnStop)
        Me.grpService.Controls.Add(Me.btnStart)
        Me.grpService.Location = New System.Drawing.Point(12, 12)
        Me.grpService.Name = "grpService"
        Me.grpService.Size = New System.Drawing.Size(333, 52)
        Me.grpService.TabIndex = 11
        Me.grpService.TabStop = False
        Me.grpService.Text = "Service Status: Checking..."
        '
        'grpNotifications
        '
        Me.grpNotifications.Controls.Add(Me.btnSaveMail)
        Me.grpNotifications.Controls.Add(Me.txtTo)
        Me.grpNotifications.Controls.Add(Me.lblFrom)
        Me.grpNotifications.Controls.Add(Me.btnTest)
        Me.grpNotifications.Controls.Add(Me.txtPort)
        Me.grpNotifications.Controls.Add(Me.txtFrom)
        Me.grpNotifications.Controls.Add(Me.txtServer)
        Me.grpNotifications.Controls.Add(Me.lblTo)
        Me.grpNotifications.Controls.Add(Me.lblPort)
        Me.grpNotifications.Controls.Add(Me.lblServer)
        Me.grpNotifications.Location = New System.Drawing.Point(351, 12)
        Me.grpNotifications.Name = "grpNotifications"
        Me.grpNotifications.Size = New System.Drawing.Size(317, 103)
        Me.grpNotifications.TabIndex = 12
        Me.grpNotifications.TabStop = False
        Me.grpNotifications.Text = "SMTP Notifications"
        '
        'btnSaveMail
        '
        Me.btnSaveMail.Location = New System.Drawing.Point(236, 69)
        Me.btnSaveMail.Name = "btnSaveMail"
        Me.btnSaveMail.Size = New System.Drawing.Size(75, 23)
        Me.btnSaveMail.TabIndex = 14
        Me.btnSaveMail.Text = "Save"
        Me.btnSaveMail.UseVisualStyleBackColor = True
        '
        'txtTo
        '
        Me.txtTo.Location = New System.Drawing.Point(53, 45)
        Me.txtTo.Name = "txtTo"
        Me.txtTo.Size = New System.Drawing.Size(177, 20)
        Me.txtTo.TabIndex = 11
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(14, 74)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(33, 13)
        Me.lblFrom.TabIndex = 7
        Me.lblFrom.Text = "From:"
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(236, 42)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(75, 23)
        Me.btnTest.TabIndex = 13
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(272, 19)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(39, 20)
        Me.txtPort.TabIndex = 10
        Me.txtPort.Text = "25"
        '
        'txtFrom
        '
        Me.txtFrom.Location = New System.Drawing.Point(53, 71)
        Me.txtFrom.Name = "txtFrom"
        Me.txtFrom.Size = New System.Drawing.Size(177, 20)
        Me.txtFrom.TabIndex = 12
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(53, 19)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(177, 20)
        Me.txtServer.TabIndex = 9
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(24, 48)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(23, 13)
        Me.lblTo.TabIndex = 2
        Me.lblTo.Text = "To:"
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(237, 22)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(29, 13)
        Me.lblPort.TabIndex = 1
        Me.lblPort.Text = "Port:"
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.Location = New System.Drawing.Point(6, 24)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(41, 13)
        Me.lblServer.TabIndex = 0
        Me.lblServer.Text = "Server:"
        '
        'btnSaveFiles
        '
        Me.btnSaveFiles.Location = New System.Drawing.Point(224, 92)
        Me.btnSaveFiles.Name = "btnSaveFiles"
        Me.btnSaveFiles.Size = New System.Drawing.Size(100, 23)
        Me.btnSaveFiles.TabIndex = 7
        Me.btnSaveFiles.Text = "Save"
        Me.btnSaveFiles.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(681, 297)
        Me.Controls.Add(Me.btnSaveFiles)
        Me.Controls.Add(Me.grpNotifications)
        Me.Controls.Add(Me.grpService)
        Me.Controls.Add(Me.lsvFileList)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(697, 336)
        Me.Name = "frmMain"
        Me.Text = "Crypto Honeypot v1.0.0"
        Me.grpService.ResumeLayout(False)
        Me.grpNotifications.ResumeLayout(False)
        Me.grpNotifications.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnAdd As Button
    Friend WithEvents btnRemove As Button
    Friend WithEvents btnInstall As Button
    Friend WithEvents btnUninstall As Button
    Friend WithEvents btnStart As Button
    Friend WithEvents btnStop As Button
    Friend WithEvents tmrServiceCheck As Timer
    Friend WithEvents lsvFileList As ListView
    Friend WithEvents colFile As ColumnHeader
    Friend WithEvents colHash As ColumnHeader
    Friend WithEvents grpService As GroupBox
    Friend WithEvents grpNotifications As GroupBox
    Friend WithEvents btnTest As Button
    Friend WithEvents txtPort As TextBox
    Friend WithEvents txtFrom As TextBox
    Friend WithEvents txtServer As TextBox
    Friend WithEvents lblTo As Label
    Friend WithEvents lblPort As Label
    Friend WithEvents lblServer As Label
    Friend WithEvents txtTo As TextBox
    Friend WithEvents lblFrom As Label
    Friend WithEvents btnSaveMail As Button
    Friend WithEvents btnSaveFiles As Button

End Class
