Imports System.ComponentModel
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
        Me.txtAPIKey = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtGameID = New System.Windows.Forms.TextBox()
        Me.btnStartStop = New System.Windows.Forms.Button()
        Me.tmrFetch = New System.Windows.Forms.Timer(Me.components)
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.tmrAutoStart = New System.Windows.Forms.Timer(Me.components)
        Me.btnClearLog = New System.Windows.Forms.Button()
        Me.btnFindGameID = New System.Windows.Forms.Button()
        Me.TEST_HRosterStats = New System.Windows.Forms.Button()
        Me.TEST_VRosterStats = New System.Windows.Forms.Button()
        Me.TEST_Export = New System.Windows.Forms.Button()
        Me.TEST_HomeRoster = New System.Windows.Forms.Button()
        Me.TEST_VRoster = New System.Windows.Forms.Button()
        Me.TEST_BoxScore = New System.Windows.Forms.Button()
        Me.lblLeagueID = New System.Windows.Forms.Label()
        Me.lblGameID = New System.Windows.Forms.Label()
        Me.txtLeagueID = New System.Windows.Forms.TextBox()
        Me.txtSeaonID = New System.Windows.Forms.TextBox()
        Me.lblHomeID = New System.Windows.Forms.Label()
        Me.lblSesaonID = New System.Windows.Forms.Label()
        Me.txtHomeID = New System.Windows.Forms.TextBox()
        Me.lblAwayID = New System.Windows.Forms.Label()
        Me.txtAwayID = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtAPIKey
        '
        Me.txtAPIKey.Location = New System.Drawing.Point(131, 12)
        Me.txtAPIKey.Name = "txtAPIKey"
        Me.txtAPIKey.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtAPIKey.Size = New System.Drawing.Size(160, 20)
        Me.txtAPIKey.TabIndex = 0
        Me.txtAPIKey.UseSystemPasswordChar = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(297, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 14)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "API Key"
        '
        'txtGameID
        '
        Me.txtGameID.Location = New System.Drawing.Point(131, 96)
        Me.txtGameID.Name = "txtGameID"
        Me.txtGameID.Size = New System.Drawing.Size(99, 20)
        Me.txtGameID.TabIndex = 4
        '
        'btnStartStop
        '
        Me.btnStartStop.Location = New System.Drawing.Point(754, 12)
        Me.btnStartStop.Name = "btnStartStop"
        Me.btnStartStop.Size = New System.Drawing.Size(75, 76)
        Me.btnStartStop.TabIndex = 6
        Me.btnStartStop.Text = "Start / Stop"
        Me.btnStartStop.UseVisualStyleBackColor = True
        '
        'tmrFetch
        '
        Me.tmrFetch.Interval = 333
        '
        'lstLog
        '
        Me.lstLog.FormattingEnabled = True
        Me.lstLog.ItemHeight = 14
        Me.lstLog.Location = New System.Drawing.Point(348, 12)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(404, 158)
        Me.lstLog.TabIndex = 8
        '
        'tmrAutoStart
        '
        Me.tmrAutoStart.Interval = 1000
        '
        'btnClearLog
        '
        Me.btnClearLog.Location = New System.Drawing.Point(754, 96)
        Me.btnClearLog.Name = "btnClearLog"
        Me.btnClearLog.Size = New System.Drawing.Size(75, 75)
        Me.btnClearLog.TabIndex = 9
        Me.btnClearLog.Text = "Clear Log"
        Me.btnClearLog.UseVisualStyleBackColor = True
        '
        'btnFindGameID
        '
        Me.btnFindGameID.Location = New System.Drawing.Point(50, 12)
        Me.btnFindGameID.Name = "btnFindGameID"
        Me.btnFindGameID.Size = New System.Drawing.Size(75, 156)
        Me.btnFindGameID.TabIndex = 10
        Me.btnFindGameID.Text = "New Game"
        Me.btnFindGameID.UseVisualStyleBackColor = True
        '
        'TEST_HRosterStats
        '
        Me.TEST_HRosterStats.Location = New System.Drawing.Point(181, 422)
        Me.TEST_HRosterStats.Name = "TEST_HRosterStats"
        Me.TEST_HRosterStats.Size = New System.Drawing.Size(99, 23)
        Me.TEST_HRosterStats.TabIndex = 11
        Me.TEST_HRosterStats.Text = "H Roster Stats"
        Me.TEST_HRosterStats.UseVisualStyleBackColor = True
        '
        'TEST_VRosterStats
        '
        Me.TEST_VRosterStats.Location = New System.Drawing.Point(65, 355)
        Me.TEST_VRosterStats.Name = "TEST_VRosterStats"
        Me.TEST_VRosterStats.Size = New System.Drawing.Size(99, 23)
        Me.TEST_VRosterStats.TabIndex = 12
        Me.TEST_VRosterStats.Text = "V Roster Stats"
        Me.TEST_VRosterStats.UseVisualStyleBackColor = True
        '
        'TEST_Export
        '
        Me.TEST_Export.Location = New System.Drawing.Point(65, 450)
        Me.TEST_Export.Name = "TEST_Export"
        Me.TEST_Export.Size = New System.Drawing.Size(99, 23)
        Me.TEST_Export.TabIndex = 13
        Me.TEST_Export.Text = "Export"
        Me.TEST_Export.UseVisualStyleBackColor = True
        '
        'TEST_HomeRoster
        '
        Me.TEST_HomeRoster.Location = New System.Drawing.Point(181, 393)
        Me.TEST_HomeRoster.Name = "TEST_HomeRoster"
        Me.TEST_HomeRoster.Size = New System.Drawing.Size(99, 23)
        Me.TEST_HomeRoster.TabIndex = 14
        Me.TEST_HomeRoster.Text = "H Roster"
        Me.TEST_HomeRoster.UseVisualStyleBackColor = True
        '
        'TEST_VRoster
        '
        Me.TEST_VRoster.Location = New System.Drawing.Point(65, 322)
        Me.TEST_VRoster.Name = "TEST_VRoster"
        Me.TEST_VRoster.Size = New System.Drawing.Size(99, 23)
        Me.TEST_VRoster.TabIndex = 15
        Me.TEST_VRoster.Text = "V Roster"
        Me.TEST_VRoster.UseVisualStyleBackColor = True
        '
        'TEST_BoxScore
        '
        Me.TEST_BoxScore.Location = New System.Drawing.Point(65, 393)
        Me.TEST_BoxScore.Name = "TEST_BoxScore"
        Me.TEST_BoxScore.Size = New System.Drawing.Size(99, 23)
        Me.TEST_BoxScore.TabIndex = 16
        Me.TEST_BoxScore.Text = "BatOrder"
        Me.TEST_BoxScore.UseVisualStyleBackColor = True
        '
        'lblLeagueID
        '
        Me.lblLeagueID.AutoSize = True
        Me.lblLeagueID.Location = New System.Drawing.Point(236, 41)
        Me.lblLeagueID.Name = "lblLeagueID"
        Me.lblLeagueID.Size = New System.Drawing.Size(55, 14)
        Me.lblLeagueID.TabIndex = 17
        Me.lblLeagueID.Text = "League ID"
        '
        'lblGameID
        '
        Me.lblGameID.AutoSize = True
        Me.lblGameID.Location = New System.Drawing.Point(236, 99)
        Me.lblGameID.Name = "lblGameID"
        Me.lblGameID.Size = New System.Drawing.Size(47, 14)
        Me.lblGameID.TabIndex = 18
        Me.lblGameID.Text = "Game ID"
        '
        'txtLeagueID
        '
        Me.txtLeagueID.Location = New System.Drawing.Point(131, 40)
        Me.txtLeagueID.Name = "txtLeagueID"
        Me.txtLeagueID.Size = New System.Drawing.Size(99, 20)
        Me.txtLeagueID.TabIndex = 19
        '
        'txtSeaonID
        '
        Me.txtSeaonID.Location = New System.Drawing.Point(131, 68)
        Me.txtSeaonID.Name = "txtSeaonID"
        Me.txtSeaonID.Size = New System.Drawing.Size(99, 20)
        Me.txtSeaonID.TabIndex = 23
        '
        'lblHomeID
        '
        Me.lblHomeID.AutoSize = True
        Me.lblHomeID.Location = New System.Drawing.Point(236, 128)
        Me.lblHomeID.Name = "lblHomeID"
        Me.lblHomeID.Size = New System.Drawing.Size(46, 14)
        Me.lblHomeID.TabIndex = 22
        Me.lblHomeID.Text = "Home ID"
        '
        'lblSesaonID
        '
        Me.lblSesaonID.AutoSize = True
        Me.lblSesaonID.Location = New System.Drawing.Point(236, 71)
        Me.lblSesaonID.Name = "lblSesaonID"
        Me.lblSesaonID.Size = New System.Drawing.Size(56, 14)
        Me.lblSesaonID.TabIndex = 21
        Me.lblSesaonID.Text = "Season ID"
        '
        'txtHomeID
        '
        Me.txtHomeID.Location = New System.Drawing.Point(131, 124)
        Me.txtHomeID.Name = "txtHomeID"
        Me.txtHomeID.Size = New System.Drawing.Size(99, 20)
        Me.txtHomeID.TabIndex = 20
        '
        'lblAwayID
        '
        Me.lblAwayID.AutoSize = True
        Me.lblAwayID.Location = New System.Drawing.Point(236, 154)
        Me.lblAwayID.Name = "lblAwayID"
        Me.lblAwayID.Size = New System.Drawing.Size(49, 14)
        Me.lblAwayID.TabIndex = 25
        Me.lblAwayID.Text = "Away ID"
        '
        'txtAwayID
        '
        Me.txtAwayID.Location = New System.Drawing.Point(131, 150)
        Me.txtAwayID.Name = "txtAwayID"
        Me.txtAwayID.Size = New System.Drawing.Size(99, 20)
        Me.txtAwayID.TabIndex = 24
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(842, 184)
        Me.Controls.Add(Me.lblAwayID)
        Me.Controls.Add(Me.txtAwayID)
        Me.Controls.Add(Me.txtSeaonID)
        Me.Controls.Add(Me.lblHomeID)
        Me.Controls.Add(Me.lblSesaonID)
        Me.Controls.Add(Me.txtHomeID)
        Me.Controls.Add(Me.txtLeagueID)
        Me.Controls.Add(Me.lblGameID)
        Me.Controls.Add(Me.lblLeagueID)
        Me.Controls.Add(Me.TEST_BoxScore)
        Me.Controls.Add(Me.TEST_VRoster)
        Me.Controls.Add(Me.TEST_HomeRoster)
        Me.Controls.Add(Me.TEST_Export)
        Me.Controls.Add(Me.TEST_VRosterStats)
        Me.Controls.Add(Me.TEST_HRosterStats)
        Me.Controls.Add(Me.btnFindGameID)
        Me.Controls.Add(Me.btnClearLog)
        Me.Controls.Add(Me.lstLog)
        Me.Controls.Add(Me.btnStartStop)
        Me.Controls.Add(Me.txtGameID)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtAPIKey)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "PointStreak Fetch"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtAPIKey As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtGameID As System.Windows.Forms.TextBox
    Friend WithEvents btnStartStop As System.Windows.Forms.Button
    Friend WithEvents tmrFetch As System.Windows.Forms.Timer
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents tmrAutoStart As System.Windows.Forms.Timer
    Friend WithEvents btnClearLog As System.Windows.Forms.Button
    Friend WithEvents btnFindGameID As System.Windows.Forms.Button
    Friend WithEvents TEST_HRosterStats As System.Windows.Forms.Button
    Friend WithEvents TEST_VRosterStats As System.Windows.Forms.Button
    Friend WithEvents TEST_Export As System.Windows.Forms.Button
    Friend WithEvents TEST_HomeRoster As System.Windows.Forms.Button
    Friend WithEvents TEST_VRoster As System.Windows.Forms.Button
    Friend WithEvents TEST_BoxScore As System.Windows.Forms.Button
    Friend WithEvents lblLeagueID As System.Windows.Forms.Label
    Friend WithEvents lblGameID As System.Windows.Forms.Label
    Friend WithEvents txtLeagueID As System.Windows.Forms.TextBox
    Friend WithEvents txtSeaonID As System.Windows.Forms.TextBox
    Friend WithEvents lblHomeID As System.Windows.Forms.Label
    Friend WithEvents lblSesaonID As System.Windows.Forms.Label
    Friend WithEvents txtHomeID As System.Windows.Forms.TextBox
    Friend WithEvents lblAwayID As System.Windows.Forms.Label
    Friend WithEvents txtAwayID As System.Windows.Forms.TextBox

End Class
