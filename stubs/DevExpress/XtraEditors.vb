' Stand-in for DevExpress.XtraEditors (TextEdit, ButtonEdit, SpinEdit), which no package registry
' here serves. Only the members PelvaVel's forms use, built on WinForms' TextBox and Button:
' typing sets EditValue, an editor button raises ButtonClick, Properties.ReadOnly holds.

Namespace DevExpress.Utils
    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    Public Class AppearanceOptions
        Public Property UseBackColor As Boolean
        Public Property UseTextOptions As Boolean
    End Class

    Public Class AppearanceObject
        Public Property BackColor As Color
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Controls
    Public Enum ButtonPredefines
        Glyph
        Ellipsis
        Close
        Right
        Left
        Up
        Down
        OK
        Plus
        Minus
        Redo
        Undo
        Combo
        Delete
        Search
        Clear
        SpinUp
        SpinDown
        SpinRight
        SpinLeft
        DropDown
    End Enum

    Public Enum BorderStyles
        NoBorder
        Simple
        Flat
        HotFlat
        UltraFlat
        Style3D
        Office2003
        [Default]
    End Enum

    Public Class EditorButton
        Public Property Kind As ButtonPredefines = ButtonPredefines.Ellipsis
        Public Property Caption As String = ""
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property IsLeft As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Width, ImageAlignment and Image are ignored in this stub, while DevExpress sizes and
        ''' draws the button with them; every button here is 24 pixels wide and shows text only.
        ''' </summary>
        Public Sub New(ByVal Kind As ButtonPredefines, ByVal Caption As String, ByVal Width As Integer, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal IsLeft As Boolean, ByVal ImageAlignment As DevExpress.Utils.HorzAlignment, ByVal Image As Image)
            Me.Kind = Kind
            Me.Caption = Caption
            Me.Enabled = Enabled
            Me.Visible = Visible
            Me.IsLeft = IsLeft
        End Sub
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Button As EditorButton
        Public Sub New(ByVal Button As EditorButton)
            Me.Button = Button
        End Sub
    End Class

    Public Delegate Sub ButtonPressedEventHandler(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)
        Friend Owner As DevExpress.XtraEditors.ButtonEdit

        Public Sub AddRange(ByVal Buttons As EditorButton())
            For Each B As EditorButton In Buttons
                Add(B)
                ' Only AddRange makes a visible button in this stub; a button put in Buttons with
                ' Add stays in the list with no control, unlike DevExpress, which shows it.
                If Owner IsNot Nothing Then Owner.AddButton(B)
            Next
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    Public Class RepositoryItemTextEdit
        Implements System.ComponentModel.ISupportInitialize
        Private ReadOnly Owner As TextEdit

        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property AppearanceFocused As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property Buttons As New Controls.EditorButtonCollection
        Public Property ButtonsStyle As Controls.BorderStyles
        Public Property MinValue As Decimal
        Public Property MaxValue As Decimal
        Public Property UseCtrlIncrement As Boolean

        Friend Sub New(ByVal Owner As TextEdit)
            Me.Owner = Owner
            Buttons.Owner = TryCast(Owner, ButtonEdit)
        End Sub

        Public Property [ReadOnly] As Boolean
            Get
                Return Owner.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                Owner.ReadOnly = value
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        ' The appearance set in the designer takes effect once initialisation ends.
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            ' Appearance changed after EndInit never reaches the box in this stub, unlike
            ' DevExpress, which applies appearance changes at once; only BackColor and horizontal
            ' alignment are copied.
            If Appearance.Options.UseBackColor Then Owner.BackColor = Appearance.BackColor
            If Appearance.Options.UseTextOptions Then
                Select Case Appearance.TextOptions.HAlignment
                    Case DevExpress.Utils.HorzAlignment.Center : Owner.TextAlign = HorizontalAlignment.Center
                    Case DevExpress.Utils.HorzAlignment.Far : Owner.TextAlign = HorizontalAlignment.Right
                End Select
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A text box whose EditValue follows its text; setting EditValue shows the value as text.
    ''' </summary>
    Public Class TextEdit
        Inherits TextBox
        Private mEditValue As Object
        Private Setting As Boolean

        Public Event EditValueChanged As EventHandler
        Public ReadOnly Property Properties As RepositoryItemTextEdit
        Public Property EnterMoveNextControl As Boolean

        Public Sub New()
            Properties = New RepositoryItemTextEdit(Me)
        End Sub

        Public Property EditValue As Object
            Get
                Return mEditValue
            End Get
            Set(ByVal value As Object)
                mEditValue = value
                Setting = True
                Text = If(value Is Nothing, "", value.ToString)
                Setting = False
                ' This stub raises EditValueChanged on every set, even with an equal value,
                ' whereas DevExpress raises it only when the value changes.
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If Setting Then Return
            mEditValue = ParseText(Text)
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Function ParseText(ByVal Text As String) As Object
            Return Text
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If EnterMoveNextControl AndAlso e.KeyCode = Keys.Enter AndAlso Parent IsNot Nothing Then
                Parent.SelectNextControl(Me, True, True, True, True)
                e.Handled = True
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A TextEdit with buttons at its side; pressing one raises ButtonClick.
    ''' </summary>
    Public Class ButtonEdit
        Inherits TextEdit

        Public Event ButtonClick As Global.DevExpress.XtraEditors.Controls.ButtonPressedEventHandler

        Friend Sub AddButton(ByVal B As Global.DevExpress.XtraEditors.Controls.EditorButton)
            Dim Btn As New Button With {
                .Text = If(B.Kind = Global.DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis AndAlso B.Caption = "", "...", B.Caption),
                .Enabled = B.Enabled, .Visible = B.Visible, .Width = 24, .Cursor = Cursors.Default,
                .Dock = If(B.IsLeft, DockStyle.Left, DockStyle.Right)}
            AddHandler Btn.Click, Sub() PerformClick(B)
            Controls.Add(Btn)
        End Sub

        Public Sub PerformClick(ByVal B As Global.DevExpress.XtraEditors.Controls.EditorButton)
            RaiseEvent ButtonClick(Me, New Global.DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(B))
        End Sub
    End Class

    ''' <summary>
    ''' A numeric TextEdit: EditValue is a Decimal kept between MinValue and MaxValue; the Up and
    ''' Down keys step it by one.
    ''' </summary>
    Public Class SpinEdit
        Inherits TextEdit

        Protected Overrides Function ParseText(ByVal Text As String) As Object
            Dim D As Decimal
            If Not Decimal.TryParse(Text, D) Then Return EditValue
            If Properties.MaxValue > Properties.MinValue Then D = Math.Min(Math.Max(D, Properties.MinValue), Properties.MaxValue)
            Return D
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                EditValue = ParseText(CStr(CDec(EditValue) + If(e.KeyCode = Keys.Up, 1, -1)))
                e.Handled = True
            End If
            MyBase.OnKeyDown(e)
        End Sub
    End Class
End Namespace
