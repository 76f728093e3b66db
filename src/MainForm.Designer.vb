<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.ServerSelectIMG = New System.Windows.Forms.PictureBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.AttachDetachIMG = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.RestoreIMG = New System.Windows.Forms.PictureBox
        Me.FormCustomiser1 = New PelvaVel.FormCustomiser(Me.components)
        Me.Label4 = New System.Windows.Forms.Label
        Me.BelroroUserLoginPic = New System.Windows.Forms.PictureBox
        Me.TestPic = New System.Windows.Forms.PictureBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.PackageIMG = New System.Windows.Forms.PictureBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.NewPeriodIMG = New System.Windows.Forms.PictureBox
        Me.Label7 = New System.Windows.Forms.Label
        CType(Me.ServerSelectIMG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AttachDetachIMG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RestoreIMG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BelroroUserLoginPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TestPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PackageIMG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewPeriodIMG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 107)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "انتخاب دیتابیس"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ServerSelectIMG
        '
        Me.ServerSelectIMG.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ServerSelectIMG.Image = CType(resources.GetObject("ServerSelectIMG.Image"), System.Drawing.Image)
        Me.ServerSelectIMG.Location = New System.Drawing.Point(12, 8)
        Me.ServerSelectIMG.Name = "ServerSelectIMG"
        Me.ServerSelectIMG.Size = New System.Drawing.Size(94, 96)
        Me.ServerSelectIMG.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.ServerSelectIMG.TabIndex = 1
        Me.ServerSelectIMG.TabStop = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(125, 107)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "اتصال / جداسازی"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AttachDetachIMG
        '
        Me.AttachDetachIMG.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AttachDetachIMG.Image = CType(resources.GetObject("AttachDetachIMG.Image"), System.Drawing.Image)
        Me.AttachDetachIMG.Location = New System.Drawing.Point(129, 8)
        Me.AttachDetachIMG.Name = "AttachDetachIMG"
        Me.AttachDetachIMG.Size = New System.Drawing.Size(94, 96)
        Me.AttachDetachIMG.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.AttachDetachIMG.TabIndex = 1
        Me.AttachDetachIMG.TabStop = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(247, 107)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "بازیابی"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'RestoreIMG
        '
        Me.RestoreIMG.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RestoreIMG.Image = CType(resources.GetObject("RestoreIMG.Image"), System.Drawing.Image)
        Me.RestoreIMG.Location = New System.Drawing.Point(246, 8)
        Me.RestoreIMG.Name = "RestoreIMG"
        Me.RestoreIMG.Size = New System.Drawing.Size(94, 96)
        Me.RestoreIMG.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.RestoreIMG.TabIndex = 1
        Me.RestoreIMG.TabStop = False
        '
        'FormCustomiser1
        '
        Me.FormCustomiser1.MainForm = Me
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(357, 107)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(94, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "ایجاد کاربر مهر"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BelroroUserLoginPic
        '
        Me.BelroroUserLoginPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BelroroUserLoginPic.Image = CType(resources.GetObject("BelroroUserLoginPic.Image"), System.Drawing.Image)
        Me.BelroroUserLoginPic.Location = New System.Drawing.Point(356, 8)
        Me.BelroroUserLoginPic.Name = "BelroroUserLoginPic"
        Me.BelroroUserLoginPic.Size = New System.Drawing.Size(94, 96)
        Me.BelroroUserLoginPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.BelroroUserLoginPic.TabIndex = 3
        Me.BelroroUserLoginPic.TabStop = False
        '
        'TestPic
        '
        Me.TestPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TestPic.Image = CType(resources.GetObject("TestPic.Image"), System.Drawing.Image)
        Me.TestPic.Location = New System.Drawing.Point(13, 136)
        Me.TestPic.Name = "TestPic"
        Me.TestPic.Size = New System.Drawing.Size(94, 96)
        Me.TestPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.TestPic.TabIndex = 3
        Me.TestPic.TabStop = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(14, 235)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(94, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "تست ارتباط"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PackageIMG
        '
        Me.PackageIMG.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PackageIMG.Image = CType(resources.GetObject("PackageIMG.Image"), System.Drawing.Image)
        Me.PackageIMG.Location = New System.Drawing.Point(131, 136)
        Me.PackageIMG.Name = "PackageIMG"
        Me.PackageIMG.Size = New System.Drawing.Size(94, 96)
        Me.PackageIMG.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PackageIMG.TabIndex = 3
        Me.PackageIMG.TabStop = False
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(132, 235)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "بارگذاری"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'NewPeriodIMG
        '
        Me.NewPeriodIMG.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NewPeriodIMG.Image = CType(resources.GetObject("NewPeriodIMG.Image"), System.Drawing.Image)
        Me.NewPeriodIMG.Location = New System.Drawing.Point(247, 136)
        Me.NewPeriodIMG.Name = "NewPeriodIMG"
        Me.NewPeriodIMG.Size = New System.Drawing.Size(94, 96)
        Me.NewPeriodIMG.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.NewPeriodIMG.TabIndex = 3
        Me.NewPeriodIMG.TabStop = False
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(248, 235)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "انتقال به دوره جدید"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(482, 256)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.NewPeriodIMG)
        Me.Controls.Add(Me.PackageIMG)
        Me.Controls.Add(Me.TestPic)
        Me.Controls.Add(Me.BelroroUserLoginPic)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.RestoreIMG)
        Me.Controls.Add(Me.AttachDetachIMG)
        Me.Controls.Add(Me.ServerSelectIMG)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainForm"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "تنظیمات"
        Me.TopMost = True
        CType(Me.ServerSelectIMG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AttachDetachIMG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RestoreIMG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BelroroUserLoginPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TestPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PackageIMG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewPeriodIMG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FormCustomiser1 As PelvaVel.FormCustomiser
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ServerSelectIMG As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AttachDetachIMG As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RestoreIMG As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BelroroUserLoginPic As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TestPic As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PackageIMG As System.Windows.Forms.PictureBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents NewPeriodIMG As System.Windows.Forms.PictureBox

End Class
