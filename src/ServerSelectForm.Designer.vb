<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerSelectForm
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
        Me.components = New System.ComponentModel.Container()
        Me.FormCustomiser1 = New PelvaVel.FormCustomiser(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ServersBox = New System.Windows.Forms.ComboBox()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.OKBTN = New System.Windows.Forms.Button()
        Me.OldServerNameBox = New DevExpress.XtraEditors.TextEdit()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.RecentConfigBox = New System.Windows.Forms.ComboBox()
        Me.OldDatabaseNameBox = New DevExpress.XtraEditors.TextEdit()
        Me.RemoveFromListBtn = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ConnectionTimeOutTxt = New DevExpress.XtraEditors.SpinEdit()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DatabasesBox = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CompuresBox = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        CType(Me.OldServerNameBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OldDatabaseNameBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnectionTimeOutTxt.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'FormCustomiser1
        '
        Me.FormCustomiser1.MainForm = Me
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ServersBox
        '
        Me.ServersBox.FormattingEnabled = True
        Me.ServersBox.Location = New System.Drawing.Point(21, 82)
        Me.ServersBox.Name = "ServersBox"
        Me.ServersBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ServersBox.Size = New System.Drawing.Size(172, 21)
        Me.ServersBox.TabIndex = 1
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CancelBtn.Location = New System.Drawing.Point(10, 234)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 2
        Me.CancelBtn.Text = "انصراف"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'OKBTN
        '
        Me.OKBTN.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.OKBTN.Location = New System.Drawing.Point(91, 234)
        Me.OKBTN.Name = "OKBTN"
        Me.OKBTN.Size = New System.Drawing.Size(75, 23)
        Me.OKBTN.TabIndex = 1
        Me.OKBTN.Text = "ادامه"
        Me.OKBTN.UseVisualStyleBackColor = True
        '
        'OldServerNameBox
        '
        Me.OldServerNameBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OldServerNameBox.EnterMoveNextControl = True
        Me.OldServerNameBox.Location = New System.Drawing.Point(83, 23)
        Me.OldServerNameBox.Name = "OldServerNameBox"
        Me.OldServerNameBox.Properties.Appearance.BackColor = System.Drawing.Color.WhiteSmoke
        Me.OldServerNameBox.Properties.Appearance.Options.UseBackColor = True
        Me.OldServerNameBox.Properties.Appearance.Options.UseTextOptions = True
        Me.OldServerNameBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.OldServerNameBox.Properties.AppearanceFocused.Options.UseTextOptions = True
        Me.OldServerNameBox.Properties.AppearanceFocused.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.OldServerNameBox.Properties.ReadOnly = True
        Me.OldServerNameBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OldServerNameBox.Size = New System.Drawing.Size(175, 20)
        Me.OldServerNameBox.TabIndex = 9
        Me.OldServerNameBox.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(286, 78)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "دوره"
        '
        'RecentConfigBox
        '
        Me.RecentConfigBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RecentConfigBox.FormattingEnabled = True
        Me.RecentConfigBox.Location = New System.Drawing.Point(6, 153)
        Me.RecentConfigBox.Name = "RecentConfigBox"
        Me.RecentConfigBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RecentConfigBox.Size = New System.Drawing.Size(258, 21)
        Me.RecentConfigBox.TabIndex = 0
        '
        'OldDatabaseNameBox
        '
        Me.OldDatabaseNameBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OldDatabaseNameBox.EnterMoveNextControl = True
        Me.OldDatabaseNameBox.Location = New System.Drawing.Point(83, 72)
        Me.OldDatabaseNameBox.Name = "OldDatabaseNameBox"
        Me.OldDatabaseNameBox.Properties.Appearance.BackColor = System.Drawing.Color.WhiteSmoke
        Me.OldDatabaseNameBox.Properties.Appearance.Options.UseBackColor = True
        Me.OldDatabaseNameBox.Properties.Appearance.Options.UseTextOptions = True
        Me.OldDatabaseNameBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.OldDatabaseNameBox.Properties.AppearanceFocused.Options.UseTextOptions = True
        Me.OldDatabaseNameBox.Properties.AppearanceFocused.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.OldDatabaseNameBox.Properties.ReadOnly = True
        Me.OldDatabaseNameBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OldDatabaseNameBox.Size = New System.Drawing.Size(175, 20)
        Me.OldDatabaseNameBox.TabIndex = 9
        Me.OldDatabaseNameBox.TabStop = False
        '
        'RemoveFromListBtn
        '
        Me.RemoveFromListBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RemoveFromListBtn.Location = New System.Drawing.Point(6, 124)
        Me.RemoveFromListBtn.Name = "RemoveFromListBtn"
        Me.RemoveFromListBtn.Size = New System.Drawing.Size(102, 23)
        Me.RemoveFromListBtn.TabIndex = 1
        Me.RemoveFromListBtn.TabStop = False
        Me.RemoveFromListBtn.Text = "حذف از لیست"
        Me.RemoveFromListBtn.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label12.Location = New System.Drawing.Point(281, 162)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(50, 13)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "انتخاب ها"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(286, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(32, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "سرور"
        '
        'ConnectionTimeOutTxt
        '
        Me.ConnectionTimeOutTxt.EditValue = New Decimal(New Integer() {15, 0, 0, 0})
        Me.ConnectionTimeOutTxt.EnterMoveNextControl = True
        Me.ConnectionTimeOutTxt.Location = New System.Drawing.Point(93, 152)
        Me.ConnectionTimeOutTxt.Name = "ConnectionTimeOutTxt"
        Me.ConnectionTimeOutTxt.Properties.Appearance.Options.UseTextOptions = True
        Me.ConnectionTimeOutTxt.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ConnectionTimeOutTxt.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.ConnectionTimeOutTxt.Properties.MaxValue = New Decimal(New Integer() {100, 0, 0, 0})
        Me.ConnectionTimeOutTxt.Properties.MinValue = New Decimal(New Integer() {5, 0, 0, 0})
        Me.ConnectionTimeOutTxt.Properties.UseCtrlIncrement = False
        Me.ConnectionTimeOutTxt.Size = New System.Drawing.Size(100, 20)
        Me.ConnectionTimeOutTxt.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(199, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "نام یا IP کامپیوتر مرکزی"
        '
        'Label16
        '
        Me.Label16.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(199, 155)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(111, 13)
        Me.Label16.TabIndex = 12
        Me.Label16.Text = "حداکثر زمان ایجاد ارتباط"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(54, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(259, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "(اگر کامپیوتر مرکزی وجود ندارد این گزینه را خالی گذارید)"
        '
        'DatabasesBox
        '
        Me.DatabasesBox.FormattingEnabled = True
        Me.DatabasesBox.Location = New System.Drawing.Point(21, 117)
        Me.DatabasesBox.Name = "DatabasesBox"
        Me.DatabasesBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DatabasesBox.Size = New System.Drawing.Size(172, 21)
        Me.DatabasesBox.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(226, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "نام سرور دیتابیس"
        '
        'CompuresBox
        '
        Me.CompuresBox.FormattingEnabled = True
        Me.CompuresBox.Location = New System.Drawing.Point(21, 26)
        Me.CompuresBox.Name = "CompuresBox"
        Me.CompuresBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CompuresBox.Size = New System.Drawing.Size(172, 21)
        Me.CompuresBox.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label6.Location = New System.Drawing.Point(268, 121)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "نام دوره"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(6, 5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.RightToLeftLayout = True
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(344, 223)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.OldServerNameBox)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.RemoveFromListBtn)
        Me.TabPage1.Controls.Add(Me.OldDatabaseNameBox)
        Me.TabPage1.Controls.Add(Me.RecentConfigBox)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(336, 197)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "انتخاب"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ServersBox)
        Me.TabPage2.Controls.Add(Me.CompuresBox)
        Me.TabPage2.Controls.Add(Me.ConnectionTimeOutTxt)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.Label16)
        Me.TabPage2.Controls.Add(Me.DatabasesBox)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(336, 197)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "ایجاد"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ServerSelectForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(362, 262)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OKBTN)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ServerSelectForm"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "انتخاب سرور"
        Me.TopMost = True
        CType(Me.OldServerNameBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OldDatabaseNameBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnectionTimeOutTxt.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FormCustomiser1 As FormCustomiser
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ServersBox As System.Windows.Forms.ComboBox
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents OKBTN As System.Windows.Forms.Button
    Friend WithEvents OldServerNameBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents RecentConfigBox As System.Windows.Forms.ComboBox
    Friend WithEvents OldDatabaseNameBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RemoveFromListBtn As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ConnectionTimeOutTxt As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DatabasesBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CompuresBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
End Class
