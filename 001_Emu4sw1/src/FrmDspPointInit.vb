''' <summary>
''' Shows a notice window with no close box, centred over its owner, and suppresses the Alt+F4 key
''' press.
''' </summary>
Public Class FrmDspPointInit

    Private Sub FrmDspPointInit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '○[閉じる]ボタンを無効化
        Me.ControlBox = False
        '○フォーム変換処理
        gClsStrings.SetTranslationForm(Me)

        '○Windows画面の場合
        If String.Compare(System.AppDomain.CurrentDomain.FriendlyName, "DefaultDomain") <> 0 Then
            ' Integer division halves the size difference. For example, an owner 800 wide and a
            ' form 300 wide give an X offset of 250.
            Me.Location = New Point( _
                Me.Owner.Location.X + (Me.Owner.Width - Me.Width) \ 2, _
                Me.Owner.Location.Y + (Me.Owner.Height - Me.Height) \ 2)
        End If


    End Sub


    Private Sub FrmDspPointInit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.Alt = True And e.KeyCode = Keys.F4 Then
            e.SuppressKeyPress = True
        End If

    End Sub
End Class
