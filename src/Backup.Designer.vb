<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Backup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Backup))
        Me.DBFoundLbl = New System.Windows.Forms.Label()
        Me.LastDateModifiedlbl = New System.Windows.Forms.Label()
        Me.DateModifiedFieldlbl = New System.Windows.Forms.Label()
        Me.backButton = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.CancellationButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DBFoundLbl
        '
        Me.DBFoundLbl.AutoSize = True
        Me.DBFoundLbl.Location = New System.Drawing.Point(16, 44)
        Me.DBFoundLbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.DBFoundLbl.Name = "DBFoundLbl"
        Me.DBFoundLbl.Size = New System.Drawing.Size(83, 16)
        Me.DBFoundLbl.TabIndex = 3
        Me.DBFoundLbl.Text = "DBFoundLbl"
        '
        'LastDateModifiedlbl
        '
        Me.LastDateModifiedlbl.AutoSize = True
        Me.LastDateModifiedlbl.Location = New System.Drawing.Point(16, 90)
        Me.LastDateModifiedlbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LastDateModifiedlbl.Name = "LastDateModifiedlbl"
        Me.LastDateModifiedlbl.Size = New System.Drawing.Size(123, 16)
        Me.LastDateModifiedlbl.TabIndex = 4
        Me.LastDateModifiedlbl.Text = "Last Date Modified:"
        '
        'DateModifiedFieldlbl
        '
        Me.DateModifiedFieldlbl.AutoSize = True
        Me.DateModifiedFieldlbl.Location = New System.Drawing.Point(156, 90)
        Me.DateModifiedFieldlbl.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.DateModifiedFieldlbl.Name = "DateModifiedFieldlbl"
        Me.DateModifiedFieldlbl.Size = New System.Drawing.Size(137, 16)
        Me.DateModifiedFieldlbl.TabIndex = 5
        Me.DateModifiedFieldlbl.Text = "DateModifiedFieldLbl"
        '
        'backButton
        '
        Me.backButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.backButton.Location = New System.Drawing.Point(128, 151)
        Me.backButton.Margin = New System.Windows.Forms.Padding(4)
        Me.backButton.Name = "backButton"
        Me.backButton.Size = New System.Drawing.Size(78, 31)
        Me.backButton.TabIndex = 17
        Me.backButton.Text = "Back"
        Me.backButton.UseVisualStyleBackColor = True
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(214, 151)
        Me.NextButton.Margin = New System.Windows.Forms.Padding(4)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(78, 31)
        Me.NextButton.TabIndex = 16
        Me.NextButton.Text = "Backup"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'CancellationButton
        '
        Me.CancellationButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancellationButton.Location = New System.Drawing.Point(329, 151)
        Me.CancellationButton.Margin = New System.Windows.Forms.Padding(4)
        Me.CancellationButton.Name = "CancellationButton"
        Me.CancellationButton.Size = New System.Drawing.Size(78, 31)
        Me.CancellationButton.TabIndex = 15
        Me.CancellationButton.Text = "Cancel"
        Me.CancellationButton.UseVisualStyleBackColor = True
        '
        'Backup
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(415, 195)
        Me.Controls.Add(Me.backButton)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.CancellationButton)
        Me.Controls.Add(Me.DateModifiedFieldlbl)
        Me.Controls.Add(Me.LastDateModifiedlbl)
        Me.Controls.Add(Me.DBFoundLbl)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "Backup"
        Me.Text = "NorvoRo Local Data Migration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DBFoundLbl As Label
    Friend WithEvents LastDateModifiedlbl As Label
    Friend WithEvents DateModifiedFieldlbl As Label
    Friend WithEvents backButton As Button
    Friend WithEvents NextButton As Button
    Friend WithEvents CancellationButton As Button
End Class
