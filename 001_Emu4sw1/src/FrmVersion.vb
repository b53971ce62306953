Option Explicit On 

Public Class FrmVersion

	''' <summary>フォームLoad処理</summary>
	''' <param name="sender">イベント発生元オブジェクト</param>
	''' <param name="e">イベントデータ</param>
	Private Sub FrmVersion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			'言語に応じた文言を設定
			gClsStrings.SetTranslationForm(Me)

			' Font size is read-only, so a new font two units larger is built.
			lblProductName.Font = New Font(lblProductName.Font.FontFamily, lblProductName.Font.Size + 2)
			lblVersion.Text &= " " & My.Application.Info.Version.Major & "." _
								& My.Application.Info.Version.Minor & "." _
								& My.Application.Info.Version.Build
			lblCopyRight.Text = My.Application.Info.Copyright

		Catch ex As Exception

		Finally

		End Try
	End Sub

	''' <summary>閉じるボタンクリック処理</summary>
	''' <param name="sender">イベント発生元オブジェクト</param>
	''' <param name="e">イベントデータ</param>
	Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		Try
			Me.Close()

		Catch ex As Exception

		Finally

		End Try
	End Sub
End Class
