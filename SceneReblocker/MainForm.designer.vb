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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.txtSceneIn = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.dlgSaveFile = New System.Windows.Forms.SaveFileDialog()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.rbZOffset = New System.Windows.Forms.RadioButton()
        Me.rbZLiteral = New System.Windows.Forms.RadioButton()
        Me.btnGo = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numX = New System.Windows.Forms.NumericUpDown()
        Me.numY = New System.Windows.Forms.NumericUpDown()
        Me.numZ = New System.Windows.Forms.NumericUpDown()
        Me.numRot = New System.Windows.Forms.NumericUpDown()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.pgScene = New System.Windows.Forms.TabPage()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.pgDetails = New System.Windows.Forms.TabPage()
        Me.txtDetails = New System.Windows.Forms.TextBox()
        Me.pgTranspose = New System.Windows.Forms.TabPage()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pgZ = New System.Windows.Forms.TabPage()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.pgRot = New System.Windows.Forms.TabPage()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.numCtrY = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.numCtrX = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.pgFlip = New System.Windows.Forms.TabPage()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.chkFlipY = New System.Windows.Forms.CheckBox()
        Me.chkFlipX = New System.Windows.Forms.CheckBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label14 = New System.Windows.Forms.Label()
        CType(Me.numX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.pgScene.SuspendLayout()
        Me.pgDetails.SuspendLayout()
        Me.pgTranspose.SuspendLayout()
        Me.pgZ.SuspendLayout()
        Me.pgRot.SuspendLayout()
        CType(Me.numCtrY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCtrX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgFlip.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtSceneIn
        '
        Me.txtSceneIn.Location = New System.Drawing.Point(19, 35)
        Me.txtSceneIn.Name = "txtSceneIn"
        Me.txtSceneIn.Size = New System.Drawing.Size(184, 20)
        Me.txtSceneIn.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "File to Modify:"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(209, 36)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(56, 19)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Load"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(60, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "X"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(60, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Y"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(39, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(14, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Z"
        '
        'rbZOffset
        '
        Me.rbZOffset.AutoSize = True
        Me.rbZOffset.Location = New System.Drawing.Point(87, 60)
        Me.rbZOffset.Name = "rbZOffset"
        Me.rbZOffset.Size = New System.Drawing.Size(75, 17)
        Me.rbZOffset.TabIndex = 12
        Me.rbZOffset.TabStop = True
        Me.rbZOffset.Text = "Transpose"
        Me.rbZOffset.UseVisualStyleBackColor = True
        '
        'rbZLiteral
        '
        Me.rbZLiteral.AutoSize = True
        Me.rbZLiteral.Location = New System.Drawing.Point(183, 60)
        Me.rbZLiteral.Name = "rbZLiteral"
        Me.rbZLiteral.Size = New System.Drawing.Size(41, 17)
        Me.rbZLiteral.TabIndex = 13
        Me.rbZLiteral.TabStop = True
        Me.rbZLiteral.Text = "Set"
        Me.rbZLiteral.UseVisualStyleBackColor = True
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(194, 272)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(124, 23)
        Me.btnGo.TabIndex = 14
        Me.btnGo.Text = "Save Transposed"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(13, 265)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblStatus.TabIndex = 18
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(70, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Rotation"
        '
        'numX
        '
        Me.numX.DecimalPlaces = 7
        Me.numX.Increment = New Decimal(New Integer() {25, 0, 0, 262144})
        Me.numX.Location = New System.Drawing.Point(80, 20)
        Me.numX.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.numX.Minimum = New Decimal(New Integer() {3000, 0, 0, -2147483648})
        Me.numX.Name = "numX"
        Me.numX.Size = New System.Drawing.Size(137, 20)
        Me.numX.TabIndex = 22
        Me.numX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numY
        '
        Me.numY.DecimalPlaces = 7
        Me.numY.Increment = New Decimal(New Integer() {25, 0, 0, 262144})
        Me.numY.Location = New System.Drawing.Point(80, 46)
        Me.numY.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.numY.Minimum = New Decimal(New Integer() {3000, 0, 0, -2147483648})
        Me.numY.Name = "numY"
        Me.numY.Size = New System.Drawing.Size(137, 20)
        Me.numY.TabIndex = 23
        Me.numY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numZ
        '
        Me.numZ.DecimalPlaces = 7
        Me.numZ.Increment = New Decimal(New Integer() {25, 0, 0, 262144})
        Me.numZ.Location = New System.Drawing.Point(87, 25)
        Me.numZ.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.numZ.Minimum = New Decimal(New Integer() {3000, 0, 0, -2147483648})
        Me.numZ.Name = "numZ"
        Me.numZ.Size = New System.Drawing.Size(137, 20)
        Me.numZ.TabIndex = 24
        Me.numZ.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numRot
        '
        Me.numRot.DecimalPlaces = 7
        Me.numRot.Increment = New Decimal(New Integer() {25, 0, 0, 262144})
        Me.numRot.Location = New System.Drawing.Point(123, 26)
        Me.numRot.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.numRot.Minimum = New Decimal(New Integer() {3000, 0, 0, -2147483648})
        Me.numRot.Name = "numRot"
        Me.numRot.Size = New System.Drawing.Size(137, 20)
        Me.numRot.TabIndex = 25
        Me.numRot.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.pgScene)
        Me.TabControl1.Controls.Add(Me.pgDetails)
        Me.TabControl1.Controls.Add(Me.pgTranspose)
        Me.TabControl1.Controls.Add(Me.pgZ)
        Me.TabControl1.Controls.Add(Me.pgRot)
        Me.TabControl1.Controls.Add(Me.pgFlip)
        Me.TabControl1.Location = New System.Drawing.Point(12, 18)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(311, 244)
        Me.TabControl1.TabIndex = 0
        '
        'pgScene
        '
        Me.pgScene.Controls.Add(Me.Label15)
        Me.pgScene.Controls.Add(Me.Label9)
        Me.pgScene.Controls.Add(Me.txtSceneIn)
        Me.pgScene.Controls.Add(Me.Label1)
        Me.pgScene.Controls.Add(Me.Button1)
        Me.pgScene.Location = New System.Drawing.Point(4, 22)
        Me.pgScene.Name = "pgScene"
        Me.pgScene.Padding = New System.Windows.Forms.Padding(3)
        Me.pgScene.Size = New System.Drawing.Size(303, 218)
        Me.pgScene.TabIndex = 0
        Me.pgScene.Text = "Scene File"
        Me.pgScene.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(16, 123)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(248, 43)
        Me.Label15.TabIndex = 6
        Me.Label15.Text = "NOTE: You will need to manually create an .INI for new scenes."
        Me.Label15.UseMnemonic = False
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(16, 85)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(223, 28)
        Me.Label9.TabIndex = 3
        Me.Label9.Text = "Select a .flm scene file to modify."
        Me.Label9.UseMnemonic = False
        '
        'pgDetails
        '
        Me.pgDetails.Controls.Add(Me.txtDetails)
        Me.pgDetails.Location = New System.Drawing.Point(4, 22)
        Me.pgDetails.Name = "pgDetails"
        Me.pgDetails.Padding = New System.Windows.Forms.Padding(3)
        Me.pgDetails.Size = New System.Drawing.Size(303, 218)
        Me.pgDetails.TabIndex = 4
        Me.pgDetails.Text = "Details"
        Me.pgDetails.UseVisualStyleBackColor = True
        '
        'txtDetails
        '
        Me.txtDetails.Location = New System.Drawing.Point(6, 6)
        Me.txtDetails.Multiline = True
        Me.txtDetails.Name = "txtDetails"
        Me.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDetails.Size = New System.Drawing.Size(294, 206)
        Me.txtDetails.TabIndex = 0
        Me.txtDetails.Text = "(no scene loaded)"
        '
        'pgTranspose
        '
        Me.pgTranspose.Controls.Add(Me.Label10)
        Me.pgTranspose.Controls.Add(Me.numX)
        Me.pgTranspose.Controls.Add(Me.Label3)
        Me.pgTranspose.Controls.Add(Me.Label4)
        Me.pgTranspose.Controls.Add(Me.numY)
        Me.pgTranspose.Location = New System.Drawing.Point(4, 22)
        Me.pgTranspose.Name = "pgTranspose"
        Me.pgTranspose.Padding = New System.Windows.Forms.Padding(3)
        Me.pgTranspose.Size = New System.Drawing.Size(303, 218)
        Me.pgTranspose.TabIndex = 1
        Me.pgTranspose.Text = "Transpose"
        Me.pgTranspose.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(15, 79)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(277, 126)
        Me.Label10.TabIndex = 24
        Me.Label10.Text = resources.GetString("Label10.Text")
        Me.Label10.UseMnemonic = False
        '
        'pgZ
        '
        Me.pgZ.Controls.Add(Me.Label12)
        Me.pgZ.Controls.Add(Me.Label11)
        Me.pgZ.Controls.Add(Me.rbZLiteral)
        Me.pgZ.Controls.Add(Me.Label5)
        Me.pgZ.Controls.Add(Me.rbZOffset)
        Me.pgZ.Controls.Add(Me.numZ)
        Me.pgZ.Location = New System.Drawing.Point(4, 22)
        Me.pgZ.Name = "pgZ"
        Me.pgZ.Padding = New System.Windows.Forms.Padding(3)
        Me.pgZ.Size = New System.Drawing.Size(303, 218)
        Me.pgZ.TabIndex = 2
        Me.pgZ.Text = "Z Height"
        Me.pgZ.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(18, 149)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(274, 56)
        Me.Label12.TabIndex = 26
        Me.Label12.Text = "NOTE: Many actions drop to the FLOOR Mesh defined in the set.  Setting Z may not " & _
    "change them at all." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label12.UseMnemonic = False
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(15, 80)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(277, 69)
        Me.Label11.TabIndex = 25
        Me.Label11.Text = "Use Transpose to move the height of a scene up or down by an amount.  Use Set to " & _
    "specifically set all Z values." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label11.UseMnemonic = False
        '
        'pgRot
        '
        Me.pgRot.Controls.Add(Me.Label13)
        Me.pgRot.Controls.Add(Me.numCtrY)
        Me.pgRot.Controls.Add(Me.Label7)
        Me.pgRot.Controls.Add(Me.numCtrX)
        Me.pgRot.Controls.Add(Me.Label6)
        Me.pgRot.Controls.Add(Me.numRot)
        Me.pgRot.Controls.Add(Me.Label2)
        Me.pgRot.Location = New System.Drawing.Point(4, 22)
        Me.pgRot.Name = "pgRot"
        Me.pgRot.Padding = New System.Windows.Forms.Padding(3)
        Me.pgRot.Size = New System.Drawing.Size(303, 218)
        Me.pgRot.TabIndex = 3
        Me.pgRot.Text = "Rotation"
        Me.pgRot.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(13, 111)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(273, 93)
        Me.Label13.TabIndex = 32
        Me.Label13.Text = "Sets the amount to rotate the scene, in Degrees. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Contrary to c" & _
    "ommon sense, Positive is counterclockwise, Negative is clockwise." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label13.UseMnemonic = False
        '
        'numCtrY
        '
        Me.numCtrY.DecimalPlaces = 7
        Me.numCtrY.Increment = New Decimal(New Integer() {25, 0, 0, 262144})
        Me.numCtrY.Location = New System.Drawing.Point(123, 79)
        Me.numCtrY.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.numCtrY.Minimum = New Decimal(New Integer() {3000, 0, 0, -2147483648})
        Me.numCtrY.Name = "numCtrY"
        Me.numCtrY.Size = New System.Drawing.Size(137, 20)
        Me.numCtrY.TabIndex = 29
        Me.numCtrY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(26, 81)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(91, 13)
        Me.Label7.TabIndex = 28
        Me.Label7.Text = "Rotation Center Y"
        '
        'numCtrX
        '
        Me.numCtrX.DecimalPlaces = 7
        Me.numCtrX.Increment = New Decimal(New Integer() {25, 0, 0, 262144})
        Me.numCtrX.Location = New System.Drawing.Point(123, 54)
        Me.numCtrX.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.numCtrX.Minimum = New Decimal(New Integer() {3000, 0, 0, -2147483648})
        Me.numCtrX.Name = "numCtrX"
        Me.numCtrX.Size = New System.Drawing.Size(137, 20)
        Me.numCtrX.TabIndex = 27
        Me.numCtrX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(26, 56)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(91, 13)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "Rotation Center X"
        '
        'pgFlip
        '
        Me.pgFlip.Controls.Add(Me.Label8)
        Me.pgFlip.Controls.Add(Me.chkFlipY)
        Me.pgFlip.Controls.Add(Me.chkFlipX)
        Me.pgFlip.Location = New System.Drawing.Point(4, 22)
        Me.pgFlip.Name = "pgFlip"
        Me.pgFlip.Padding = New System.Windows.Forms.Padding(3)
        Me.pgFlip.Size = New System.Drawing.Size(303, 218)
        Me.pgFlip.TabIndex = 5
        Me.pgFlip.Text = "Flip"
        Me.pgFlip.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(41, 82)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(212, 87)
        Me.Label8.TabIndex = 37
        Me.Label8.Text = "FlipX and FlipY will probably give really inconsistent results.  USE AT YOUR OWN " & _
    "RISK!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label8.UseMnemonic = False
        '
        'chkFlipY
        '
        Me.chkFlipY.AutoSize = True
        Me.chkFlipY.CheckAlign = System.Drawing.ContentAlignment.TopRight
        Me.chkFlipY.Location = New System.Drawing.Point(162, 44)
        Me.chkFlipY.Name = "chkFlipY"
        Me.chkFlipY.Size = New System.Drawing.Size(49, 17)
        Me.chkFlipY.TabIndex = 36
        Me.chkFlipY.Text = "FlipY"
        Me.chkFlipY.UseVisualStyleBackColor = True
        '
        'chkFlipX
        '
        Me.chkFlipX.AutoSize = True
        Me.chkFlipX.CheckAlign = System.Drawing.ContentAlignment.TopRight
        Me.chkFlipX.Location = New System.Drawing.Point(74, 44)
        Me.chkFlipX.Name = "chkFlipX"
        Me.chkFlipX.Size = New System.Drawing.Size(49, 17)
        Me.chkFlipX.TabIndex = 35
        Me.chkFlipX.Text = "FlipX"
        Me.chkFlipX.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(214, 307)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(109, 13)
        Me.LinkLabel1.TabIndex = 19
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.pelvaren.com"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.Label14.Location = New System.Drawing.Point(13, 307)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(76, 13)
        Me.Label14.TabIndex = 20
        Me.Label14.Text = "talteza / DRATEVEL"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(330, 336)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "MainForm"
        Me.Text = "Scene ReBlocker"
        CType(Me.numX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.pgScene.ResumeLayout(False)
        Me.pgScene.PerformLayout()
        Me.pgDetails.ResumeLayout(False)
        Me.pgDetails.PerformLayout()
        Me.pgTranspose.ResumeLayout(False)
        Me.pgTranspose.PerformLayout()
        Me.pgZ.ResumeLayout(False)
        Me.pgZ.PerformLayout()
        Me.pgRot.ResumeLayout(False)
        Me.pgRot.PerformLayout()
        CType(Me.numCtrY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCtrX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgFlip.ResumeLayout(False)
        Me.pgFlip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtSceneIn As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dlgSaveFile As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents rbZOffset As System.Windows.Forms.RadioButton
    Friend WithEvents rbZLiteral As System.Windows.Forms.RadioButton
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numX As System.Windows.Forms.NumericUpDown
    Friend WithEvents numY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numZ As System.Windows.Forms.NumericUpDown
    Friend WithEvents numRot As System.Windows.Forms.NumericUpDown
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents pgScene As System.Windows.Forms.TabPage
    Friend WithEvents pgTranspose As System.Windows.Forms.TabPage
    Friend WithEvents pgZ As System.Windows.Forms.TabPage
    Friend WithEvents pgRot As System.Windows.Forms.TabPage
    Friend WithEvents numCtrY As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents numCtrX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents pgDetails As System.Windows.Forms.TabPage
    Friend WithEvents txtDetails As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents pgFlip As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkFlipY As System.Windows.Forms.CheckBox
    Friend WithEvents chkFlipX As System.Windows.Forms.CheckBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label14 As System.Windows.Forms.Label

End Class
