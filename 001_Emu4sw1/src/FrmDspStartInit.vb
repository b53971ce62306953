''' <summary>
''' Shows a startup notice with no close box, centred in the primary screen's working area, and
''' suppresses the Alt+F4 key press.
''' </summary>
Public Class FrmDspStartInit

    Private Sub FrmDspStartInit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '○[閉じる]ボタンを無効化
        Me.ControlBox = False
        '○フォーム変換処理
        gClsStrings.SetTranslationForm(Me)

        '○Windows画面の場合
        If String.Compare(System.AppDomain.CurrentDomain.FriendlyName, "DefaultDomain") <> 0 Then
            Dim pwa As Rectangle = Screen.PrimaryScreen.WorkingArea
            ' The position is computed from the working area's width and height alone. For
            ' example, a width of 1920 and a form 400 wide give X = 760.
            Me.Location = New Point((pwa.Width - Me.Width) \ 2, _
                                   (pwa.Height - Me.Height) \ 2)
        End If


    End Sub


    Private Sub FrmDspStartInit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.Alt = True And e.KeyCode = Keys.F4 Then
            '~~~ Alt + F4 キャンセル
            e.SuppressKeyPress = True
        End If

    End Sub
End Class
