<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Listing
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rbBoth = New System.Windows.Forms.RadioButton()
        Me.rbAC = New System.Windows.Forms.RadioButton()
        Me.rbStatic = New System.Windows.Forms.RadioButton()
        Me.btnShow = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.lbListing = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'rbBoth
        '
        Me.rbBoth.AutoSize = False
        Me.rbBoth.Checked = True
        Me.rbBoth.Location = New System.Drawing.Point(12, 12)
        Me.rbBoth.Name = "rbBoth"
        Me.rbBoth.Size = New System.Drawing.Size(60, 20)
        Me.rbBoth.Text = "Both"
        '
        'rbAC
        '
        Me.rbAC.AutoSize = False
        Me.rbAC.Location = New System.Drawing.Point(80, 12)
        Me.rbAC.Name = "rbAC"
        Me.rbAC.Size = New System.Drawing.Size(75, 20)
        Me.rbAC.Text = "Aircraft"
        '
        'rbStatic
        '
        Me.rbStatic.AutoSize = False
        Me.rbStatic.Location = New System.Drawing.Point(160, 12)
        Me.rbStatic.Name = "rbStatic"
        Me.rbStatic.Size = New System.Drawing.Size(70, 20)
        Me.rbStatic.Text = "Static"
        '
        'btnShow
        '
        Me.btnShow.Location = New System.Drawing.Point(400, 9)
        Me.btnShow.Name = "btnShow"
        Me.btnShow.Size = New System.Drawing.Size(80, 25)
        Me.btnShow.Text = "Show Item"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(490, 9)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 25)
        Me.btnSave.Text = "Save Listing"
        '
        'lbListing
        '
        Me.lbListing.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbListing.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.lbListing.HorizontalScrollbar = True
        Me.lbListing.Location = New System.Drawing.Point(12, 42)
        Me.lbListing.Name = "lbListing"
        Me.lbListing.Size = New System.Drawing.Size(578, 500)
        '
        'Listing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(602, 554)
        Me.Controls.Add(Me.rbBoth)
        Me.Controls.Add(Me.rbAC)
        Me.Controls.Add(Me.rbStatic)
        Me.Controls.Add(Me.btnShow)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.lbListing)
        Me.Name = "Listing"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "SAMM - Listings and Tools"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbBoth As System.Windows.Forms.RadioButton
    Friend WithEvents rbAC As System.Windows.Forms.RadioButton
    Friend WithEvents rbStatic As System.Windows.Forms.RadioButton
    Friend WithEvents btnShow As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents lbListing As System.Windows.Forms.ListBox
End Class
