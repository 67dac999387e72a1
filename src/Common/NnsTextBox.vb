Namespace Global.NnsTextBox

    ''' <summary>数字入力用テキストボックス（日付項目は「/」も可）</summary>
    Public Class NnsTextBox
        Inherits TextBox

        Public mblnDate As Boolean              'True=「/」を入力可

        '入力できる最大桁数
        Public Property mintMaxByte() As Integer
            Get
                ' Backed by MaxLength, so it caps the number of characters the user can type.
                Return MaxLength
            End Get
            Set(ByVal value As Integer)
                MaxLength = value
            End Set
        End Property

        ''' <summary>
        ''' Typed characters other than digits, control keys and, for date boxes, "/" are discarded
        ''' before the base handler runs; only keystrokes are checked here.
        ''' </summary>
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso Not (mblnDate AndAlso e.KeyChar = "/"c) Then
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub
    End Class

End Namespace
