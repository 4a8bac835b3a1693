<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class DlgModularTapOff
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents BtnCancel As System.Windows.Forms.Button
    Public WithEvents BtnOK As System.Windows.Forms.Button
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents CbProp1 As System.Windows.Forms.ComboBox
    Public WithEvents Img As System.Windows.Forms.PictureBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.LbPlates = New System.Windows.Forms.Label()
        Me.CbProp13 = New System.Windows.Forms.ComboBox()
        Me.LbProp13 = New System.Windows.Forms.Label()
        Me.LbProp3 = New System.Windows.Forms.Label()
        Me.CbProp3 = New System.Windows.Forms.ComboBox()
        Me.LbProp2 = New System.Windows.Forms.Label()
        Me.CbProp2 = New System.Windows.Forms.ComboBox()
        Me.LbProp1 = New System.Windows.Forms.Label()
        Me.CbProp1 = New System.Windows.Forms.ComboBox()
        Me.Img = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.EdtProp8 = New System.Windows.Forms.TextBox()
        Me.EdtProp7 = New System.Windows.Forms.TextBox()
        Me.EdtProp6 = New System.Windows.Forms.TextBox()
        Me.EdtProp5 = New System.Windows.Forms.TextBox()
        Me.LbProp12 = New System.Windows.Forms.Label()
        Me.CbProp12 = New System.Windows.Forms.ComboBox()
        Me.LbProp11 = New System.Windows.Forms.Label()
        Me.CbProp11 = New System.Windows.Forms.ComboBox()
        Me.LbProp10 = New System.Windows.Forms.Label()
        Me.CbProp10 = New System.Windows.Forms.ComboBox()
        Me.LbProp9 = New System.Windows.Forms.Label()
        Me.CbProp9 = New System.Windows.Forms.ComboBox()
        Me.LbProp8 = New System.Windows.Forms.Label()
        Me.CbProp8 = New System.Windows.Forms.ComboBox()
        Me.LbProp7 = New System.Windows.Forms.Label()
        Me.CbProp7 = New System.Windows.Forms.ComboBox()
        Me.LbProp6 = New System.Windows.Forms.Label()
        Me.CbProp6 = New System.Windows.Forms.ComboBox()
        Me.LbProp5 = New System.Windows.Forms.Label()
        Me.CbProp5 = New System.Windows.Forms.ComboBox()
        Me.LbProp4 = New System.Windows.Forms.Label()
        Me.CbProp4 = New System.Windows.Forms.ComboBox()
        Me.Frame1.SuspendLayout()
        CType(Me.Img, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame2.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnCancel
        '
        Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnCancel.Location = New System.Drawing.Point(400, 493)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnCancel.Size = New System.Drawing.Size(72, 27)
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.Text = "MSG201"
        Me.BtnCancel.UseVisualStyleBackColor = False
        '
        'BtnOK
        '
        Me.BtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.BtnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BtnOK.Location = New System.Drawing.Point(320, 493)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnOK.Size = New System.Drawing.Size(72, 27)
        Me.BtnOK.TabIndex = 0
        Me.BtnOK.Text = "MSG200"
        Me.BtnOK.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.LbPlates)
        Me.Frame1.Controls.Add(Me.CbProp13)
        Me.Frame1.Controls.Add(Me.LbProp13)
        Me.Frame1.Controls.Add(Me.LbProp3)
        Me.Frame1.Controls.Add(Me.CbProp3)
        Me.Frame1.Controls.Add(Me.LbProp2)
        Me.Frame1.Controls.Add(Me.CbProp2)
        Me.Frame1.Controls.Add(Me.LbProp1)
        Me.Frame1.Controls.Add(Me.CbProp1)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(7, 7)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(281, 195)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "MSG2310"
        '
        'LbPlates
        '
        Me.LbPlates.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LbPlates.Location = New System.Drawing.Point(10, 165)
        Me.LbPlates.Name = "LbPlates"
        Me.LbPlates.Size = New System.Drawing.Size(98, 19)
        Me.LbPlates.TabIndex = 8
        Me.LbPlates.Text = "0/5"
        '
        'CbProp13
        '
        Me.CbProp13.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp13.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp13.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp13.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp13.Location = New System.Drawing.Point(114, 163)
        Me.CbProp13.Name = "CbProp13"
        Me.CbProp13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp13.Size = New System.Drawing.Size(161, 21)
        Me.CbProp13.TabIndex = 7
        '
        'LbProp13
        '
        Me.LbProp13.Location = New System.Drawing.Point(10, 147)
        Me.LbProp13.Name = "LbProp13"
        Me.LbProp13.Size = New System.Drawing.Size(98, 17)
        Me.LbProp13.TabIndex = 6
        Me.LbProp13.Text = "MSG2317"
        '
        'LbProp3
        '
        Me.LbProp3.Location = New System.Drawing.Point(10, 104)
        Me.LbProp3.Name = "LbProp3"
        Me.LbProp3.Size = New System.Drawing.Size(175, 17)
        Me.LbProp3.TabIndex = 5
        Me.LbProp3.Text = "MSG2315"
        '
        'CbProp3
        '
        Me.CbProp3.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp3.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp3.Location = New System.Drawing.Point(5, 122)
        Me.CbProp3.Name = "CbProp3"
        Me.CbProp3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp3.Size = New System.Drawing.Size(270, 21)
        Me.CbProp3.TabIndex = 4
        '
        'LbProp2
        '
        Me.LbProp2.Location = New System.Drawing.Point(10, 61)
        Me.LbProp2.Name = "LbProp2"
        Me.LbProp2.Size = New System.Drawing.Size(175, 17)
        Me.LbProp2.TabIndex = 3
        Me.LbProp2.Text = "MSG2313"
        '
        'CbProp2
        '
        Me.CbProp2.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp2.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp2.Location = New System.Drawing.Point(5, 79)
        Me.CbProp2.Name = "CbProp2"
        Me.CbProp2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp2.Size = New System.Drawing.Size(270, 21)
        Me.CbProp2.TabIndex = 2
        '
        'LbProp1
        '
        Me.LbProp1.Location = New System.Drawing.Point(10, 18)
        Me.LbProp1.Name = "LbProp1"
        Me.LbProp1.Size = New System.Drawing.Size(175, 17)
        Me.LbProp1.TabIndex = 1
        Me.LbProp1.Text = "MSG2311"
        '
        'CbProp1
        '
        Me.CbProp1.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp1.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp1.Location = New System.Drawing.Point(5, 36)
        Me.CbProp1.Name = "CbProp1"
        Me.CbProp1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp1.Size = New System.Drawing.Size(270, 21)
        Me.CbProp1.TabIndex = 0
        '
        'Img
        '
        Me.Img.Cursor = System.Windows.Forms.Cursors.Default
        Me.Img.Location = New System.Drawing.Point(296, 31)
        Me.Img.Name = "Img"
        Me.Img.Size = New System.Drawing.Size(176, 171)
        Me.Img.TabIndex = 24
        Me.Img.TabStop = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(296, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(105, 17)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "MSG1009"
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.EdtProp8)
        Me.Frame2.Controls.Add(Me.EdtProp7)
        Me.Frame2.Controls.Add(Me.EdtProp6)
        Me.Frame2.Controls.Add(Me.EdtProp5)
        Me.Frame2.Controls.Add(Me.LbProp12)
        Me.Frame2.Controls.Add(Me.CbProp12)
        Me.Frame2.Controls.Add(Me.LbProp11)
        Me.Frame2.Controls.Add(Me.CbProp11)
        Me.Frame2.Controls.Add(Me.LbProp10)
        Me.Frame2.Controls.Add(Me.CbProp10)
        Me.Frame2.Controls.Add(Me.LbProp9)
        Me.Frame2.Controls.Add(Me.CbProp9)
        Me.Frame2.Controls.Add(Me.LbProp8)
        Me.Frame2.Controls.Add(Me.CbProp8)
        Me.Frame2.Controls.Add(Me.LbProp7)
        Me.Frame2.Controls.Add(Me.CbProp7)
        Me.Frame2.Controls.Add(Me.LbProp6)
        Me.Frame2.Controls.Add(Me.CbProp6)
        Me.Frame2.Controls.Add(Me.LbProp5)
        Me.Frame2.Controls.Add(Me.CbProp5)
        Me.Frame2.Controls.Add(Me.LbProp4)
        Me.Frame2.Controls.Add(Me.CbProp4)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(8, 210)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(464, 277)
        Me.Frame2.TabIndex = 5
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "MSG2320"
        '
        'EdtProp8
        '
        Me.EdtProp8.AcceptsReturn = True
        Me.EdtProp8.BackColor = System.Drawing.SystemColors.Window
        Me.EdtProp8.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtProp8.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtProp8.Location = New System.Drawing.Point(187, 132)
        Me.EdtProp8.MaxLength = 20
        Me.EdtProp8.Name = "EdtProp8"
        Me.EdtProp8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtProp8.Size = New System.Drawing.Size(182, 21)
        Me.EdtProp8.TabIndex = 26
        Me.EdtProp8.Visible = False
        '
        'EdtProp7
        '
        Me.EdtProp7.AcceptsReturn = True
        Me.EdtProp7.BackColor = System.Drawing.SystemColors.Window
        Me.EdtProp7.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtProp7.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtProp7.Location = New System.Drawing.Point(187, 105)
        Me.EdtProp7.MaxLength = 20
        Me.EdtProp7.Name = "EdtProp7"
        Me.EdtProp7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtProp7.Size = New System.Drawing.Size(182, 21)
        Me.EdtProp7.TabIndex = 25
        Me.EdtProp7.Visible = False
        '
        'EdtProp6
        '
        Me.EdtProp6.AcceptsReturn = True
        Me.EdtProp6.BackColor = System.Drawing.SystemColors.Window
        Me.EdtProp6.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtProp6.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtProp6.Location = New System.Drawing.Point(187, 77)
        Me.EdtProp6.MaxLength = 20
        Me.EdtProp6.Name = "EdtProp6"
        Me.EdtProp6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtProp6.Size = New System.Drawing.Size(182, 21)
        Me.EdtProp6.TabIndex = 24
        Me.EdtProp6.Visible = False
        '
        'EdtProp5
        '
        Me.EdtProp5.AcceptsReturn = True
        Me.EdtProp5.BackColor = System.Drawing.SystemColors.Window
        Me.EdtProp5.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EdtProp5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EdtProp5.Location = New System.Drawing.Point(187, 48)
        Me.EdtProp5.MaxLength = 20
        Me.EdtProp5.Name = "EdtProp5"
        Me.EdtProp5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EdtProp5.Size = New System.Drawing.Size(182, 21)
        Me.EdtProp5.TabIndex = 23
        Me.EdtProp5.Visible = False
        '
        'LbProp12
        '
        Me.LbProp12.Location = New System.Drawing.Point(6, 249)
        Me.LbProp12.Name = "LbProp12"
        Me.LbProp12.Size = New System.Drawing.Size(175, 17)
        Me.LbProp12.TabIndex = 21
        Me.LbProp12.Text = "Prop12"
        Me.LbProp12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CbProp12
        '
        Me.CbProp12.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp12.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp12.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp12.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp12.Location = New System.Drawing.Point(187, 245)
        Me.CbProp12.Name = "CbProp12"
        Me.CbProp12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp12.Size = New System.Drawing.Size(270, 21)
        Me.CbProp12.TabIndex = 22
        '
        'LbProp11
        '
        Me.LbProp11.Location = New System.Drawing.Point(6, 221)
        Me.LbProp11.Name = "LbProp11"
        Me.LbProp11.Size = New System.Drawing.Size(175, 17)
        Me.LbProp11.TabIndex = 19
        Me.LbProp11.Text = "Prop11"
        Me.LbProp11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CbProp11
        '
        Me.CbProp11.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp11.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp11.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp11.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp11.Location = New System.Drawing.Point(187, 217)
        Me.CbProp11.Name = "CbProp11"
        Me.CbProp11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp11.Size = New System.Drawing.Size(270, 21)
        Me.CbProp11.TabIndex = 20
        '
        'LbProp10
        '
        Me.LbProp10.Location = New System.Drawing.Point(6, 193)
        Me.LbProp10.Name = "LbProp10"
        Me.LbProp10.Size = New System.Drawing.Size(175, 17)
        Me.LbProp10.TabIndex = 17
        Me.LbProp10.Text = "Prop10"
        Me.LbProp10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CbProp10
        '
        Me.CbProp10.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp10.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp10.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp10.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp10.Location = New System.Drawing.Point(187, 189)
        Me.CbProp10.Name = "CbProp10"
        Me.CbProp10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp10.Size = New System.Drawing.Size(270, 21)
        Me.CbProp10.TabIndex = 18
        '
        'LbProp9
        '
        Me.LbProp9.Location = New System.Drawing.Point(6, 164)
        Me.LbProp9.Name = "LbProp9"
        Me.LbProp9.Size = New System.Drawing.Size(175, 17)
        Me.LbProp9.TabIndex = 15
        Me.LbProp9.Text = "Prop9"
        Me.LbProp9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CbProp9
        '
        Me.CbProp9.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp9.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp9.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp9.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp9.Location = New System.Drawing.Point(187, 160)
        Me.CbProp9.Name = "CbProp9"
        Me.CbProp9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp9.Size = New System.Drawing.Size(270, 21)
        Me.CbProp9.TabIndex = 16
        '
        'LbProp8
        '
        Me.LbProp8.Location = New System.Drawing.Point(6, 136)
        Me.LbProp8.Name = "LbProp8"
        Me.LbProp8.Size = New System.Drawing.Size(175, 17)
        Me.LbProp8.TabIndex = 13
        Me.LbProp8.Text = "Prop8"
        Me.LbProp8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CbProp8
        '
        Me.CbProp8.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp8.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp8.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp8.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp8.Location = New System.Drawing.Point(187, 132)
        Me.CbProp8.Name = "CbProp8"
        Me.CbProp8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp8.Size = New System.Drawing.Size(270, 21)
        Me.CbProp8.TabIndex = 14
        '
        'LbProp7
        '
        Me.LbProp7.Location = New System.Drawing.Point(6, 108)
        Me.LbProp7.Name = "LbProp7"
        Me.LbProp7.Size = New System.Drawing.Size(175, 17)
        Me.LbProp7.TabIndex = 11
        Me.LbProp7.Text = "Prop7"
        Me.LbProp7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CbProp7
        '
        Me.CbProp7.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp7.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp7.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp7.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp7.Location = New System.Drawing.Point(187, 104)
        Me.CbProp7.Name = "CbProp7"
        Me.CbProp7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp7.Size = New System.Drawing.Size(270, 21)
        Me.CbProp7.TabIndex = 12
        '
        'LbProp6
        '
        Me.LbProp6.Location = New System.Drawing.Point(6, 80)
        Me.LbProp6.Name = "LbProp6"
        Me.LbProp6.Size = New System.Drawing.Size(175, 17)
        Me.LbProp6.TabIndex = 9
        Me.LbProp6.Text = "Prop6"
        Me.LbProp6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CbProp6
        '
        Me.CbProp6.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp6.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp6.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp6.Location = New System.Drawing.Point(187, 76)
        Me.CbProp6.Name = "CbProp6"
        Me.CbProp6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp6.Size = New System.Drawing.Size(270, 21)
        Me.CbProp6.TabIndex = 10
        '
        'LbProp5
        '
        Me.LbProp5.Location = New System.Drawing.Point(6, 51)
        Me.LbProp5.Name = "LbProp5"
        Me.LbProp5.Size = New System.Drawing.Size(175, 17)
        Me.LbProp5.TabIndex = 7
        Me.LbProp5.Text = "Prop5"
        Me.LbProp5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CbProp5
        '
        Me.CbProp5.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp5.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp5.Location = New System.Drawing.Point(187, 47)
        Me.CbProp5.Name = "CbProp5"
        Me.CbProp5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp5.Size = New System.Drawing.Size(270, 21)
        Me.CbProp5.TabIndex = 8
        '
        'LbProp4
        '
        Me.LbProp4.Location = New System.Drawing.Point(6, 23)
        Me.LbProp4.Name = "LbProp4"
        Me.LbProp4.Size = New System.Drawing.Size(175, 17)
        Me.LbProp4.TabIndex = 6
        Me.LbProp4.Text = "Prop4"
        Me.LbProp4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CbProp4
        '
        Me.CbProp4.BackColor = System.Drawing.SystemColors.Window
        Me.CbProp4.Cursor = System.Windows.Forms.Cursors.Default
        Me.CbProp4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbProp4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CbProp4.Location = New System.Drawing.Point(187, 19)
        Me.CbProp4.Name = "CbProp4"
        Me.CbProp4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CbProp4.Size = New System.Drawing.Size(270, 21)
        Me.CbProp4.TabIndex = 6
        '
        'DlgModularTapOff
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(480, 527)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Img)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 28)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgModularTapOff"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MSG2300"
        Me.Frame1.ResumeLayout(False)
        CType(Me.Img, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LbProp1 As System.Windows.Forms.Label
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Friend WithEvents LbProp3 As System.Windows.Forms.Label
    Public WithEvents CbProp3 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp2 As System.Windows.Forms.Label
    Public WithEvents CbProp2 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp4 As System.Windows.Forms.Label
    Public WithEvents CbProp4 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp12 As System.Windows.Forms.Label
    Public WithEvents CbProp12 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp11 As System.Windows.Forms.Label
    Public WithEvents CbProp11 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp10 As System.Windows.Forms.Label
    Public WithEvents CbProp10 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp9 As System.Windows.Forms.Label
    Public WithEvents CbProp9 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp8 As System.Windows.Forms.Label
    Public WithEvents CbProp8 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp7 As System.Windows.Forms.Label
    Public WithEvents CbProp7 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp6 As System.Windows.Forms.Label
    Public WithEvents CbProp6 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp5 As System.Windows.Forms.Label
    Public WithEvents CbProp5 As System.Windows.Forms.ComboBox
    Friend WithEvents LbProp13 As System.Windows.Forms.Label
    Public WithEvents CbProp13 As System.Windows.Forms.ComboBox
    Friend WithEvents LbPlates As System.Windows.Forms.Label
    Public WithEvents EdtProp8 As System.Windows.Forms.TextBox
    Public WithEvents EdtProp7 As System.Windows.Forms.TextBox
    Public WithEvents EdtProp6 As System.Windows.Forms.TextBox
    Public WithEvents EdtProp5 As System.Windows.Forms.TextBox
#End Region
End Class
