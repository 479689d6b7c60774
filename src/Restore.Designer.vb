<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Restore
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Restore))
        Me.CancellationButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.RestoreDBFoundlbl = New System.Windows.Forms.Label()
        Me.backButton = New System.Windows.Forms.Button()
        Me.LastDateModifiedlbl = New System.Windows.Forms.Label()
        Me.DateModifiedFieldlbl = New System.Windows.Forms.Label()
        Me.BackedUpDbLbl = New System.Windows.Forms.Label()
        Me.BackedUpDBModifiedLbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CancellationButton
        '
        Me.CancellationButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancellationButton.Location = New System.Drawing.Point(421, 208)
        Me.CancellationButton.Margin = New System.Windows.Forms.Padding(4)
        Me.CancellationButton.Name = "CancellationButton"
        Me.CancellationButton.Size = New System.Drawing.Size(78, 31)
        Me.CancellationButton.TabIndex = 2
        Me.CancellationButton.Text = "Cancel"
        Me.CancellationButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(306, 208)
        Me.NextButton.Margin = New System.Windows.Forms.Padding(4)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(78, 31)
        Me.NextButton.TabIndex = 3
        Me.NextButton.Text = "Restore"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'RestoreDBFoundlbl
        '
        Me.RestoreDBFoundlbl.AutoSize = True
        Me.RestoreDBFoundlbl.Location = New System.Drawing.Point(16, 44)
        Me.RestoreDBFoundlbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.RestoreDBFoundlbl.Name = "RestoreDBFoundlbl"
        Me.RestoreDBFoundlbl.Size = New System.Drawing.Size(49, 16)
        Me.RestoreDBFoundlbl.TabIndex = 4
        Me.RestoreDBFoundlbl.Text = "Label1"
        '
        'backButton
        '
        Me.backButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.backButton.Location = New System.Drawing.Point(220, 208)
        Me.backButton.Margin = New System.Windows.Forms.Padding(4)
        Me.backButton.Name = "backButton"
        Me.backButton.Size = New System.Drawing.Size(78, 31)
        Me.backButton.TabIndex = 7
        Me.backButton.Text = "Back"
        Me.backButton.UseVisualStyleBackColor = True
        '
        'LastDateModifiedlbl
        '
        Me.LastDateModifiedlbl.AutoSize = True
        Me.LastDateModifiedlbl.Location = New System.Drawing.Point(17, 112)
        Me.LastDateModifiedlbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LastDateModifiedlbl.Name = "LastDateModifiedlbl"
        Me.LastDateModifiedlbl.Size = New System.Drawing.Size(198, 16)
        Me.LastDateModifiedlbl.TabIndex = 11
        Me.LastDateModifiedlbl.Text = "Installed DB Last Date Modified:"
        '
        'DateModifiedFieldlbl
        '
        Me.DateModifiedFieldlbl.AutoSize = True
        Me.DateModifiedFieldlbl.Location = New System.Drawing.Point(247, 112)
        Me.DateModifiedFieldlbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.DateModifiedFieldlbl.Name = "DateModifiedFieldlbl"
        Me.DateModifiedFieldlbl.Size = New System.Drawing.Size(137, 16)
        Me.DateModifiedFieldlbl.TabIndex = 12
        Me.DateModifiedFieldlbl.Text = "DateModifiedFieldLbl"
        '
        'BackedUpDbLbl
        '
        Me.BackedUpDbLbl.AutoSize = True
        Me.BackedUpDbLbl.Location = New System.Drawing.Point(17, 146)
        Me.BackedUpDbLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.BackedUpDbLbl.Name = "BackedUpDbLbl"
        Me.BackedUpDbLbl.Size = New System.Drawing.Size(216, 16)
        Me.BackedUpDbLbl.TabIndex = 14
        Me.BackedUpDbLbl.Text = "Backed Up DB Last Date Modified:"
        '
        'BackedUpDBModifiedLbl
        '
        Me.BackedUpDBModifiedLbl.AutoSize = True
        Me.BackedUpDBModifiedLbl.Location = New System.Drawing.Point(247, 146)
        Me.BackedUpDBModifiedLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.BackedUpDBModifiedLbl.Name = "BackedUpDBModifiedLbl"
        Me.BackedUpDBModifiedLbl.Size = New System.Drawing.Size(137, 16)
        Me.BackedUpDBModifiedLbl.TabIndex = 15
        Me.BackedUpDBModifiedLbl.Text = "DateModifiedFieldLbl"
        '
        'Restore
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(512, 252)
        Me.Controls.Add(Me.BackedUpDBModifiedLbl)
        Me.Controls.Add(Me.BackedUpDbLbl)
        Me.Controls.Add(Me.DateModifiedFieldlbl)
        Me.Controls.Add(Me.LastDateModifiedlbl)
        Me.Controls.Add(Me.backButton)
        Me.Controls.Add(Me.RestoreDBFoundlbl)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.CancellationButton)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "Restore"
        Me.Text = "Land F/X Local Data Migration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CancellationButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents RestoreDBFoundlbl As System.Windows.Forms.Label
    Friend WithEvents backButton As System.Windows.Forms.Button
    Friend WithEvents LastDateModifiedlbl As Label
    Friend WithEvents DateModifiedFieldlbl As Label
    Friend WithEvents BackedUpDbLbl As Label
    Friend WithEvents BackedUpDBModifiedLbl As Label
End Class
