' Stand-in for the Janus edit controls: each is the Windows Forms control of its kind, with the
' members that formMain uses.
Namespace Janus.Windows.EditControls
    Public Class UIButton
        Inherits Button
        ' The icon is shown before the text.
        Public WriteOnly Property Icon As Icon
            Set(ByVal Value As Icon)
                Image = If(Value Is Nothing, Nothing, Value.ToBitmap())
                TextImageRelation = TextImageRelation.ImageBeforeText
            End Set
        End Property
    End Class

    Public Class UIRadioButton
        Inherits RadioButton
    End Class

    Public Class UICheckBox
        Inherits CheckBox
    End Class

    ' A bar from 0 to 100, with the percentage written on it when ShowPercentage is set.
    Public Class UIProgressBar
        Inherits Control
        Private _Value As Integer
        Public Property ShowPercentage As Boolean
        Public Property Value As Integer
            Get
                Return _Value
            End Get
            Set(ByVal Value As Integer)
                _Value = Math.Max(0, Math.Min(100, Value))
                Refresh()
            End Set
        End Property
        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(SystemColors.Control)
            e.Graphics.FillRectangle(SystemBrushes.Highlight, 0, 0, CInt((Width - 1) * _Value / 100), Height - 1)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
            If ShowPercentage Then TextRenderer.DrawText(e.Graphics, _Value & " %", Font, ClientRectangle, ForeColor)
        End Sub
    End Class

    ' A drop-down list whose items show a text and keep a value.
    Public Class UIComboBox
        Inherits ComboBox
        Public Shadows Event SelectedValueChanged As EventHandler
        Public Shadows ReadOnly Property Items As UIComboBoxItemCollection
        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            Items = New UIComboBoxItemCollection(MyBase.Items)
        End Sub
        ' The value of the chosen item, Nothing when none is chosen.
        Public Shadows ReadOnly Property SelectedValue As Object
            Get
                Dim Item As UIComboBoxItem = TryCast(SelectedItem, UIComboBoxItem)
                Return If(Item Is Nothing, Nothing, Item.Value)
            End Get
        End Property
        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectedValueChanged(Me, e)
        End Sub
    End Class

    Public Class UIComboBoxItem
        Public ReadOnly Property Text As String
        Public ReadOnly Property Value As Object
        Public Sub New(ByVal Text As String, ByVal Value As Object)
            Me.Text = Text
            Me.Value = Value
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Class UIComboBoxItemCollection
        Private ReadOnly List As ComboBox.ObjectCollection
        Friend Sub New(ByVal List As ComboBox.ObjectCollection)
            Me.List = List
        End Sub
        Public Sub Add(ByVal Text As String, ByVal Value As Object)
            List.Add(New UIComboBoxItem(Text, Value))
        End Sub
        Public Sub Clear()
            List.Clear()
        End Sub
    End Class
End Namespace
