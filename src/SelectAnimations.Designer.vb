<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectAnimations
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
        Me.lbAnimations = New System.Windows.Forms.ListBox()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.lblSelect = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbAnimations
        '
        Me.lbAnimations.FormattingEnabled = True
        Me.lbAnimations.Location = New System.Drawing.Point(15, 33)
        Me.lbAnimations.Name = "lbAnimations"
        Me.lbAnimations.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbAnimations.Size = New System.Drawing.Size(410, 290)
        Me.lbAnimations.TabIndex = 0
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(182, 339)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(75, 32)
        Me.btnGo.TabIndex = 1
        Me.btnGo.Text = "Continue"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'lblSelect
        '
        Me.lblSelect.AutoSize = True
        Me.lblSelect.Location = New System.Drawing.Point(146, 9)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.Size = New System.Drawing.Size(160, 13)
        Me.lblSelect.TabIndex = 2
        Me.lblSelect.Text = "Select animations to be included"
        '
        'SelectAnimations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 383)
        Me.Controls.Add(Me.lblSelect)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.lbAnimations)
        Me.Name = "SelectAnimations"
        Me.Text = "Select_Animations"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbAnimations As System.Windows.Forms.ListBox
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents lblSelect As System.Windows.Forms.Label
End Class
