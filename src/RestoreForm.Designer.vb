<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RestoreForm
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
        Me.FormCustomiser1 = New PelvaVel.FormCustomiser(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.ServerNameBox = New DevExpress.XtraEditors.TextEdit
        Me.Label2 = New System.Windows.Forms.Label
        Me.DatabaseNameBox = New DevExpress.XtraEditors.TextEdit
        Me.Label3 = New System.Windows.Forms.Label
        Me.BackupPath = New DevExpress.XtraEditors.ButtonEdit
        Me.RestoreBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        CType(Me.ServerNameBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DatabaseNameBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BackupPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FormCustomiser1
        '
        Me.FormCustomiser1.MainForm = Me
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(271, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "سرور"
        '
        'ServerNameBox
        '
        Me.ServerNameBox.Location = New System.Drawing.Point(91, 12)
        Me.ServerNameBox.Name = "ServerNameBox"
        Me.ServerNameBox.Properties.ReadOnly = True
        Me.ServerNameBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ServerNameBox.Size = New System.Drawing.Size(174, 20)
        Me.ServerNameBox.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(271, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "دیتابیس"
        '
        'DatabaseNameBox
        '
        Me.DatabaseNameBox.Location = New System.Drawing.Point(91, 38)
        Me.DatabaseNameBox.Name = "DatabaseNameBox"
        Me.DatabaseNameBox.Properties.ReadOnly = True
        Me.DatabaseNameBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DatabaseNameBox.Size = New System.Drawing.Size(174, 20)
        Me.DatabaseNameBox.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(271, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "فایل پشتیبان"
        '
        'BackupPath
        '
        Me.BackupPath.Location = New System.Drawing.Point(12, 90)
        Me.BackupPath.Name = "BackupPath"
        Me.BackupPath.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton})
        Me.BackupPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BackupPath.Size = New System.Drawing.Size(333, 20)
        Me.BackupPath.TabIndex = 0
        '
        'RestoreBtn
        '
        Me.RestoreBtn.Location = New System.Drawing.Point(270, 124)
        Me.RestoreBtn.Name = "RestoreBtn"
        Me.RestoreBtn.Size = New System.Drawing.Size(75, 23)
        Me.RestoreBtn.TabIndex = 1
        Me.RestoreBtn.Text = "بازیابی"
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(12, 124)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 2
        Me.CancelBtn.Text = "انصراف"
        '
        'RestoreForm
        '
        Me.AcceptButton = Me.RestoreBtn
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(355, 159)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.RestoreBtn)
        Me.Controls.Add(Me.BackupPath)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DatabaseNameBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ServerNameBox)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RestoreForm"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "بازیابی"
        CType(Me.ServerNameBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DatabaseNameBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BackupPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FormCustomiser1 As PelvaVel.FormCustomiser
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ServerNameBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DatabaseNameBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BackupPath As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents RestoreBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
End Class
