<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveScenery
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
        Me.tbLat = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbHeading = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbBank = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbPitch = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbAlt = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbLon = New System.Windows.Forms.TextBox()
        Me.cbComplexity = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbDDMMSS = New System.Windows.Forms.RadioButton()
        Me.rbDDMMmm = New System.Windows.Forms.RadioButton()
        Me.rbDDdddd = New System.Windows.Forms.RadioButton()
        Me.rbFt = New System.Windows.Forms.RadioButton()
        Me.rbM = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkAltIsAGL = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.btnDefault = New System.Windows.Forms.Button()
        Me.chkUseMain = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbLat
        '
        Me.tbLat.Location = New System.Drawing.Point(60, 19)
        Me.tbLat.Name = "tbLat"
        Me.tbLat.Size = New System.Drawing.Size(133, 20)
        Me.tbLat.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Latitude"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 252)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Complexity"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(245, 211)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Heading"
        '
        'tbHeading
        '
        Me.tbHeading.Location = New System.Drawing.Point(298, 208)
        Me.tbHeading.Name = "tbHeading"
        Me.tbHeading.Size = New System.Drawing.Size(48, 20)
        Me.tbHeading.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(144, 211)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Bank"
        '
        'tbBank
        '
        Me.tbBank.Location = New System.Drawing.Point(182, 208)
        Me.tbBank.Name = "tbBank"
        Me.tbBank.Size = New System.Drawing.Size(49, 20)
        Me.tbBank.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(49, 211)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Pitch"
        '
        'tbPitch
        '
        Me.tbPitch.Location = New System.Drawing.Point(86, 208)
        Me.tbPitch.Name = "tbPitch"
        Me.tbPitch.Size = New System.Drawing.Size(44, 20)
        Me.tbPitch.TabIndex = 8
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Altitude"
        '
        'tbAlt
        '
        Me.tbAlt.Location = New System.Drawing.Point(60, 19)
        Me.tbAlt.Name = "tbAlt"
        Me.tbAlt.Size = New System.Drawing.Size(58, 20)
        Me.tbAlt.TabIndex = 10
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(4, 63)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(54, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Longitude"
        '
        'tbLon
        '
        Me.tbLon.Location = New System.Drawing.Point(60, 60)
        Me.tbLon.Name = "tbLon"
        Me.tbLon.Size = New System.Drawing.Size(133, 20)
        Me.tbLon.TabIndex = 12
        '
        'cbComplexity
        '
        Me.cbComplexity.FormattingEnabled = True
        Me.cbComplexity.Items.AddRange(New Object() {"VERY_SPARSE", "SPARSE", "NORMAL", "DENSE", "VERY_DENSE"})
        Me.cbComplexity.Location = New System.Drawing.Point(86, 249)
        Me.cbComplexity.Name = "cbComplexity"
        Me.cbComplexity.Size = New System.Drawing.Size(126, 21)
        Me.cbComplexity.TabIndex = 14
        Me.cbComplexity.Text = "NORMAL"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbDDMMSS)
        Me.GroupBox1.Controls.Add(Me.rbDDMMmm)
        Me.GroupBox1.Controls.Add(Me.rbDDdddd)
        Me.GroupBox1.Controls.Add(Me.tbLat)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.tbLon)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Location = New System.Drawing.Point(33, 38)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(314, 94)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        '
        'rbDDMMSS
        '
        Me.rbDDMMSS.AutoSize = True
        Me.rbDDMMSS.Location = New System.Drawing.Point(216, 63)
        Me.rbDDMMSS.Name = "rbDDMMSS"
        Me.rbDDMMSS.Size = New System.Drawing.Size(92, 17)
        Me.rbDDMMSS.TabIndex = 2
        Me.rbDDMMSS.Text = "DD MM SS.ss"
        Me.rbDDMMSS.UseVisualStyleBackColor = True
        '
        'rbDDMMmm
        '
        Me.rbDDMMmm.AutoSize = True
        Me.rbDDMMmm.Location = New System.Drawing.Point(216, 40)
        Me.rbDDMMmm.Name = "rbDDMMmm"
        Me.rbDDMMmm.Size = New System.Drawing.Size(81, 17)
        Me.rbDDMMmm.TabIndex = 1
        Me.rbDDMMmm.Text = "DD MM.mm"
        Me.rbDDMMmm.UseVisualStyleBackColor = True
        '
        'rbDDdddd
        '
        Me.rbDDdddd.AutoSize = True
        Me.rbDDdddd.Checked = True
        Me.rbDDdddd.Location = New System.Drawing.Point(217, 16)
        Me.rbDDdddd.Name = "rbDDdddd"
        Me.rbDDdddd.Size = New System.Drawing.Size(68, 17)
        Me.rbDDdddd.TabIndex = 0
        Me.rbDDdddd.TabStop = True
        Me.rbDDdddd.Text = "DD.dddd"
        Me.rbDDdddd.UseVisualStyleBackColor = True
        '
        'rbFt
        '
        Me.rbFt.AutoSize = True
        Me.rbFt.Checked = True
        Me.rbFt.Location = New System.Drawing.Point(233, 20)
        Me.rbFt.Name = "rbFt"
        Me.rbFt.Size = New System.Drawing.Size(37, 17)
        Me.rbFt.TabIndex = 16
        Me.rbFt.TabStop = True
        Me.rbFt.Text = "Ft."
        Me.rbFt.UseVisualStyleBackColor = True
        '
        'rbM
        '
        Me.rbM.AutoSize = True
        Me.rbM.Location = New System.Drawing.Point(271, 20)
        Me.rbM.Name = "rbM"
        Me.rbM.Size = New System.Drawing.Size(37, 17)
        Me.rbM.TabIndex = 17
        Me.rbM.Text = "M."
        Me.rbM.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbFt)
        Me.GroupBox2.Controls.Add(Me.rbM)
        Me.GroupBox2.Controls.Add(Me.chkAltIsAGL)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.tbAlt)
        Me.GroupBox2.Location = New System.Drawing.Point(33, 138)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(314, 51)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        '
        'chkAltIsAGL
        '
        Me.chkAltIsAGL.AutoSize = True
        Me.chkAltIsAGL.Checked = True
        Me.chkAltIsAGL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAltIsAGL.Location = New System.Drawing.Point(133, 21)
        Me.chkAltIsAGL.Name = "chkAltIsAGL"
        Me.chkAltIsAGL.Size = New System.Drawing.Size(72, 17)
        Me.chkAltIsAGL.TabIndex = 19
        Me.chkAltIsAGL.Text = "Alt is AGL"
        Me.chkAltIsAGL.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(138, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 13)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "Positioning Data"
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(119, 320)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(145, 33)
        Me.btnGo.TabIndex = 21
        Me.btnGo.Text = "Compile Scenery Model"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'btnDefault
        '
        Me.btnDefault.Location = New System.Drawing.Point(240, 246)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Size = New System.Drawing.Size(107, 25)
        Me.btnDefault.TabIndex = 23
        Me.btnDefault.Text = "Set Default Posn"
        Me.btnDefault.UseVisualStyleBackColor = True
        '
        'chkUseMain
        '
        Me.chkUseMain.AutoSize = True
        Me.chkUseMain.Location = New System.Drawing.Point(100, 287)
        Me.chkUseMain.Name = "chkUseMain"
        Me.chkUseMain.Size = New System.Drawing.Size(192, 17)
        Me.chkUseMain.TabIndex = 24
        Me.chkUseMain.Text = "Save textures to main texture folder"
        Me.chkUseMain.UseVisualStyleBackColor = True
        '
        'SaveScenery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(382, 365)
        Me.Controls.Add(Me.chkUseMain)
        Me.Controls.Add(Me.btnDefault)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cbComplexity)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.tbPitch)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tbBank)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbHeading)
        Me.Controls.Add(Me.Label2)
        Me.Name = "SaveScenery"
        Me.Text = "SAMM - Place Static Model"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbLat As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbHeading As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbBank As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbPitch As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbAlt As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tbLon As System.Windows.Forms.TextBox
    Friend WithEvents cbComplexity As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbDDMMSS As System.Windows.Forms.RadioButton
    Friend WithEvents rbDDMMmm As System.Windows.Forms.RadioButton
    Friend WithEvents rbDDdddd As System.Windows.Forms.RadioButton
    Friend WithEvents rbFt As System.Windows.Forms.RadioButton
    Friend WithEvents rbM As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAltIsAGL As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents btnDefault As System.Windows.Forms.Button
    Friend WithEvents chkUseMain As System.Windows.Forms.CheckBox
End Class
