<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgFE
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents EdtBuildingName As System.Windows.Forms.TextBox
	Public WithEvents CbBuildingType As System.Windows.Forms.ComboBox
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents BtnOK As System.Windows.Forms.Button
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents BtnCancel As System.Windows.Forms.Button
	Public WithEvents edtCustomerName As System.Windows.Forms.TextBox
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents edtBuildingCode As System.Windows.Forms.TextBox
	Public WithEvents edtBuildingAddress As System.Windows.Forms.TextBox
	Public WithEvents edtBuildingCountry As System.Windows.Forms.TextBox
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents edtBuildingCity As System.Windows.Forms.TextBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.EdtBuildingName = New System.Windows.Forms.TextBox()
        Me.CbBuildingType = New System.Windows.Forms.ComboBox()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.edtCustomerName = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.edtBuildingCountry = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.edtBuildingCity = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.edtBuildingCode = New System.Windows.Forms.TextBox()
        Me.edtBuildingAddress = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'EdtBuildingName
        '
        Me.EdtBuildingName.AcceptsReturn = True
        Me.EdtBuildingName.BackColor = System.Drawing.SystemColors.Window
        Me.EdtBuildingName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtBuildingName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtBuildingName.Location = New System.Drawing.Point(98, 24)
        Me.EdtBuildingName.MaxLength = 0
        Me.EdtBuildingName.Name = "EdtBuildingName"
        Me.EdtBuildingName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtBuildingName.Size = New System.Drawing.Size(343, 20)
        Me.EdtBuildingName.TabIndex = 13
        '
        'CbBuildingType
        '
        Me.CbBuildingType.BackColor = System.Drawing.SystemColors.Window
        Me.CbBuildingType.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbBuildingType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbBuildingType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbBuildingType.Location = New System.Drawing.Point(97, 50)
        Me.CbBuildingType.Name = "CbBuildingType"
        Me.CbBuildingType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbBuildingType.Size = New System.Drawing.Size(344, 21)
        Me.CbBuildingType.TabIndex = 1
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.edtCustomerName)
        Me.Frame2.Controls.Add(Me.Label6)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(16, 12)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(455, 56)
        Me.Frame2.TabIndex = 15
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "MSG801"
        '
        'edtCustomerName
        '
        Me.edtCustomerName.AcceptsReturn = True
        Me.edtCustomerName.BackColor = System.Drawing.SystemColors.Window
        Me.edtCustomerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.edtCustomerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.edtCustomerName.Location = New System.Drawing.Point(97, 18)
        Me.edtCustomerName.MaxLength = 0
        Me.edtCustomerName.Name = "edtCustomerName"
        Me.edtCustomerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edtCustomerName.Size = New System.Drawing.Size(343, 20)
        Me.edtCustomerName.TabIndex = 15
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(15, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(80, 16)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "MSG802"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(16, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "MSG802"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(16, 83)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(80, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "MSG804"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(16, 111)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(80, 16)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "MSG805"
        '
        'BtnOK
        '
        Me.BtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.BtnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnOK.Enabled = False
        Me.BtnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnOK.Location = New System.Drawing.Point(317, 263)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOK.Size = New System.Drawing.Size(72, 27)
        Me.BtnOK.TabIndex = 8
        Me.BtnOK.Text = "MSG200"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.edtBuildingCountry)
        Me.Frame1.Controls.Add(Me.Label7)
        Me.Frame1.Controls.Add(Me.edtBuildingCity)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Controls.Add(Me.edtBuildingCode)
        Me.Frame1.Controls.Add(Me.edtBuildingAddress)
        Me.Frame1.Controls.Add(Me.EdtBuildingName)
        Me.Frame1.Controls.Add(Me.CbBuildingType)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.Controls.Add(Me.Label4)
        Me.Frame1.Controls.Add(Me.Label5)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(16, 77)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(455, 177)
        Me.Frame1.TabIndex = 14
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "MSG810"
        '
        'edtBuildingCountry
        '
        Me.edtBuildingCountry.AcceptsReturn = True
        Me.edtBuildingCountry.BackColor = System.Drawing.SystemColors.Window
        Me.edtBuildingCountry.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.edtBuildingCountry.ForeColor = System.Drawing.SystemColors.WindowText
        Me.edtBuildingCountry.Location = New System.Drawing.Point(272, 138)
        Me.edtBuildingCountry.MaxLength = 0
        Me.edtBuildingCountry.Name = "edtBuildingCountry"
        Me.edtBuildingCountry.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edtBuildingCountry.Size = New System.Drawing.Size(168, 20)
        Me.edtBuildingCountry.TabIndex = 19
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(191, 141)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(80, 16)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "MSG807"
        '
        'edtBuildingCity
        '
        Me.edtBuildingCity.AcceptsReturn = True
        Me.edtBuildingCity.BackColor = System.Drawing.SystemColors.Window
        Me.edtBuildingCity.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.edtBuildingCity.ForeColor = System.Drawing.SystemColors.WindowText
        Me.edtBuildingCity.Location = New System.Drawing.Point(272, 108)
        Me.edtBuildingCity.MaxLength = 0
        Me.edtBuildingCity.Name = "edtBuildingCity"
        Me.edtBuildingCity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edtBuildingCity.Size = New System.Drawing.Size(168, 20)
        Me.edtBuildingCity.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(191, 111)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "MSG806"
        '
        'edtBuildingCode
        '
        Me.edtBuildingCode.AcceptsReturn = True
        Me.edtBuildingCode.BackColor = System.Drawing.SystemColors.Window
        Me.edtBuildingCode.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.edtBuildingCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.edtBuildingCode.Location = New System.Drawing.Point(97, 108)
        Me.edtBuildingCode.MaxLength = 0
        Me.edtBuildingCode.Name = "edtBuildingCode"
        Me.edtBuildingCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edtBuildingCode.Size = New System.Drawing.Size(85, 20)
        Me.edtBuildingCode.TabIndex = 15
        '
        'edtBuildingAddress
        '
        Me.edtBuildingAddress.AcceptsReturn = True
        Me.edtBuildingAddress.BackColor = System.Drawing.SystemColors.Window
        Me.edtBuildingAddress.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.edtBuildingAddress.ForeColor = System.Drawing.SystemColors.WindowText
        Me.edtBuildingAddress.Location = New System.Drawing.Point(97, 79)
        Me.edtBuildingAddress.MaxLength = 0
        Me.edtBuildingAddress.Name = "edtBuildingAddress"
        Me.edtBuildingAddress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edtBuildingAddress.Size = New System.Drawing.Size(343, 20)
        Me.edtBuildingAddress.TabIndex = 14
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(16, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(80, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "MSG811"
        '
        'BtnCancel
        '
        Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCancel.Location = New System.Drawing.Point(397, 263)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCancel.Size = New System.Drawing.Size(72, 27)
        Me.BtnCancel.TabIndex = 9
        Me.BtnCancel.Text = "MSG201"
        Me.BtnCancel.UseVisualStyleBackColor = False
        '
        'DlgFE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(479, 300)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.BtnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "DlgFE"
        Me.Text = "MSG800"
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
