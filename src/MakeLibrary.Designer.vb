<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MakeLibrary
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
        Me.lbBaseFolders = New System.Windows.Forms.ListBox
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.btnGo = New System.Windows.Forms.Button
        Me.tbLibraryName = New System.Windows.Forms.TextBox
        Me.lblLibraryName = New System.Windows.Forms.Label
        Me.chkSaveAsScenery = New System.Windows.Forms.CheckBox
        Me.chkSingleLevel = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'lbBaseFolders
        '
        Me.lbBaseFolders.FormattingEnabled = True
        Me.lbBaseFolders.Location = New System.Drawing.Point(12, 41)
        Me.lbBaseFolders.Name = "lbBaseFolders"
        Me.lbBaseFolders.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbBaseFolders.Size = New System.Drawing.Size(375, 303)
        Me.lbBaseFolders.TabIndex = 0
        '
        'lblInstructions
        '
        Me.lblInstructions.AutoSize = True
        Me.lblInstructions.Location = New System.Drawing.Point(80, 15)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(241, 13)
        Me.lblInstructions.TabIndex = 1
        Me.lblInstructions.Text = "Please select the base folders you wish to include"
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(29, 395)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(111, 40)
        Me.btnGo.TabIndex = 2
        Me.btnGo.Text = "Save Library .bgl"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'tbLibraryName
        '
        Me.tbLibraryName.Location = New System.Drawing.Point(146, 360)
        Me.tbLibraryName.Name = "tbLibraryName"
        Me.tbLibraryName.Size = New System.Drawing.Size(155, 20)
        Me.tbLibraryName.TabIndex = 3
        '
        'lblLibraryName
        '
        Me.lblLibraryName.AutoSize = True
        Me.lblLibraryName.Location = New System.Drawing.Point(71, 363)
        Me.lblLibraryName.Name = "lblLibraryName"
        Me.lblLibraryName.Size = New System.Drawing.Size(69, 13)
        Me.lblLibraryName.TabIndex = 4
        Me.lblLibraryName.Text = "Library Name"
        '
        'chkSaveAsScenery
        '
        Me.chkSaveAsScenery.AutoSize = True
        Me.chkSaveAsScenery.Location = New System.Drawing.Point(165, 418)
        Me.chkSaveAsScenery.Name = "chkSaveAsScenery"
        Me.chkSaveAsScenery.Size = New System.Drawing.Size(201, 17)
        Me.chkSaveAsScenery.TabIndex = 5
        Me.chkSaveAsScenery.Text = "Save library to Add-on Scenery folder"
        Me.chkSaveAsScenery.UseVisualStyleBackColor = True
        '
        'chkSingleLevel
        '
        Me.chkSingleLevel.AutoSize = True
        Me.chkSingleLevel.Location = New System.Drawing.Point(165, 395)
        Me.chkSingleLevel.Name = "chkSingleLevel"
        Me.chkSingleLevel.Size = New System.Drawing.Size(195, 17)
        Me.chkSingleLevel.TabIndex = 6
        Me.chkSingleLevel.Text = "Save textures  to main texture folder"
        Me.chkSingleLevel.UseVisualStyleBackColor = True
        '
        'MakeLibrary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(399, 451)
        Me.Controls.Add(Me.chkSingleLevel)
        Me.Controls.Add(Me.chkSaveAsScenery)
        Me.Controls.Add(Me.lblLibraryName)
        Me.Controls.Add(Me.tbLibraryName)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.lblInstructions)
        Me.Controls.Add(Me.lbBaseFolders)
        Me.Name = "MakeLibrary"
        Me.Text = "SAMM - Make Object Library"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbBaseFolders As System.Windows.Forms.ListBox
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents tbLibraryName As System.Windows.Forms.TextBox
    Friend WithEvents lblLibraryName As System.Windows.Forms.Label
    Friend WithEvents chkSaveAsScenery As System.Windows.Forms.CheckBox
    Friend WithEvents chkSingleLevel As System.Windows.Forms.CheckBox
End Class
