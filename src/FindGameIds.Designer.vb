<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FindGameIds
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
        Me.lblLeagueID = New System.Windows.Forms.Label()
        Me.txtLeagueID = New System.Windows.Forms.TextBox()
        Me.btnSeasons = New System.Windows.Forms.Button()
        Me.lstSeasons = New System.Windows.Forms.ListBox()
        Me.lstGames = New System.Windows.Forms.ListBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblLeagueID
        '
        Me.lblLeagueID.AutoSize = True
        Me.lblLeagueID.Location = New System.Drawing.Point(12, 15)
        Me.lblLeagueID.Name = "lblLeagueID"
        Me.lblLeagueID.Size = New System.Drawing.Size(55, 14)
        Me.lblLeagueID.TabIndex = 0
        Me.lblLeagueID.Text = "League ID"
        '
        'txtLeagueID
        '
        Me.txtLeagueID.Location = New System.Drawing.Point(80, 12)
        Me.txtLeagueID.Name = "txtLeagueID"
        Me.txtLeagueID.Size = New System.Drawing.Size(99, 20)
        Me.txtLeagueID.TabIndex = 1
        '
        'btnSeasons
        '
        Me.btnSeasons.Location = New System.Drawing.Point(185, 10)
        Me.btnSeasons.Name = "btnSeasons"
        Me.btnSeasons.Size = New System.Drawing.Size(99, 23)
        Me.btnSeasons.TabIndex = 2
        Me.btnSeasons.Text = "List Seasons"
        Me.btnSeasons.UseVisualStyleBackColor = True
        '
        'lstSeasons
        '
        Me.lstSeasons.FormattingEnabled = True
        Me.lstSeasons.ItemHeight = 14
        Me.lstSeasons.Location = New System.Drawing.Point(12, 40)
        Me.lstSeasons.Name = "lstSeasons"
        Me.lstSeasons.Size = New System.Drawing.Size(140, 158)
        Me.lstSeasons.TabIndex = 3
        '
        'lstGames
        '
        Me.lstGames.FormattingEnabled = True
        Me.lstGames.ItemHeight = 14
        Me.lstGames.Location = New System.Drawing.Point(158, 40)
        Me.lstGames.Name = "lstGames"
        Me.lstGames.Size = New System.Drawing.Size(300, 158)
        Me.lstGames.TabIndex = 4
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(12, 205)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(446, 28)
        Me.lblMessage.TabIndex = 5
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(302, 236)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(383, 236)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'FindGameIds
        '
        Me.AcceptButton = Me.btnSeasons
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(470, 271)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lstGames)
        Me.Controls.Add(Me.lstSeasons)
        Me.Controls.Add(Me.btnSeasons)
        Me.Controls.Add(Me.txtLeagueID)
        Me.Controls.Add(Me.lblLeagueID)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FindGameIds"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find Game IDs"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLeagueID As System.Windows.Forms.Label
    Friend WithEvents txtLeagueID As System.Windows.Forms.TextBox
    Friend WithEvents btnSeasons As System.Windows.Forms.Button
    Friend WithEvents lstSeasons As System.Windows.Forms.ListBox
    Friend WithEvents lstGames As System.Windows.Forms.ListBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
