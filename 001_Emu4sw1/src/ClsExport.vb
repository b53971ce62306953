''' <summary>
''' Writes the current global settings, gClsConfigInfo, to the chosen file through WriteFileData;
''' when that call returns False, the message it left in exErr is shown in an error box.
''' </summary>
Public Class ClsExport

    '****************************************************************
    '   機能:   エクスポート関連
    '   入力:   (In)  strFileName   選択ファイル名
    '   戻値:   なし
    '****************************************************************
    Public Sub Export(ByVal strFileName As String)
        Dim bResult As Boolean
        Dim exErr As New Exception
        bResult = gClsConfigInfo.WriteFileData(strFileName, exErr)
        If (bResult = False) Then
            MessageBox.Show(exErr.Message, gClsStrings.GetApplicationTitle(), _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
End Class
