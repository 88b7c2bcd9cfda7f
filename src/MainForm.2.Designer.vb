<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ResultsTextBox = New System.Windows.Forms.TextBox()
        Me.VersionStaticLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.LicenseStaticLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ResultsTextBox
        '
        Me.ResultsTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultsTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ResultsTextBox.Location = New System.Drawing.Point(12, 51)
        Me.ResultsTextBox.Multiline = True
        Me.ResultsTextBox.Name = "ResultsTextBox"
        Me.ResultsTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ResultsTextBox.Size = New System.Drawing.Size(670, 371)
        Me.ResultsTextBox.TabIndex = 2
        Me.ResultsTextBox.WordWrap = False
        '
        'VersionStaticLabel
        '
        Me.VersionStaticLabel.AutoSize = True
        Me.VersionStaticLabel.Location = New System.Drawing.Point(9, 9)
        Me.VersionStaticLabel.Name = "VersionStaticLabel"
        Me.VersionStaticLabel.Size = New System.Drawing.Size(45, 13)
        Me.VersionStaticLabel.TabIndex = 3
        Me.VersionStaticLabel.Text = "Version:"
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.Location = New System.Drawing.Point(54, 9)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(63, 13)
        Me.VersionLabel.TabIndex = 4
        Me.VersionLabel.Text = "Version Info"
        '
        'LicenseStaticLabel
        '
        Me.LicenseStaticLabel.AutoSize = True
        Me.LicenseStaticLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseStaticLabel.Location = New System.Drawing.Point(9, 35)
        Me.LicenseStaticLabel.Name = "LicenseStaticLabel"
        Me.LicenseStaticLabel.Size = New System.Drawing.Size(567, 13)
        Me.LicenseStaticLabel.TabIndex = 6
        Me.LicenseStaticLabel.Text = "This software is licensed.  Use is permitted only on work produced for Northwind C" & _
    "laim Services."
        '
        'MainForm
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(694, 434)
        Me.Controls.Add(Me.LicenseStaticLabel)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.VersionStaticLabel)
        Me.Controls.Add(Me.ResultsTextBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Text = "Pritetia the Reviewer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
