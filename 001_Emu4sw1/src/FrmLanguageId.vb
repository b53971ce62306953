' Lets the user choose the program's language from the languages that have a folder under Language
' beside the executable. On load, the combo box is filled with the culture display name of each
' folder whose name is a hexadecimal LCID. The saved LCID, or else the current thread culture, is
' then preselected, with English and then the first item as fallbacks. OK converts the chosen
' display name back to an LCID and stores it as hex text. Both conversions search the same culture
' list, so a language round-trips only when its display name matches exactly.
Imports System.Globalization
Imports System.IO
Imports System.Threading

Public Class FrmLanguageId

    'カルチャ情報のリスト
    Private mCulturList() As CultureInfo = CultureInfo.GetCultures(CultureTypes.AllCultures)

    ''' <summary>
    ''' Load event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmLanguageId_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'ローカル変数宣言
        Dim LngLCID As String = ""      'LCID
        Dim IntLCID As UInt32 = 0
        Dim StrLanguage As String = ""      '旧言語を退避する

        'Comboフォーカスセット
        cmbLanguage.Select()

        'Comboに設定する値をセットする
        SetComboList()

        'LCIDを取得
        LngLCID = gClsLanguage.GetLCID

        ' The stored LCID is hexadecimal text: "0411" parses to 1041, which reaches
        ' mGetLanguageText as the decimal string "1041".
        If Not LngLCID.Equals("") Then
            'LCIDが取得できた場合

            'LCID→言語変換 
            StrLanguage = mGetLanguageText(Convert.ToInt32(LngLCID, 16))
        Else
            'LCIDが取得できなかった場合、NLSから取得

            Dim oCulInfo = Thread.CurrentThread.CurrentCulture

            ' The thread culture's LCID is already a number, so it is passed on as plain decimal
            ' text, for example 1033 as "1033".
            Dim cultureLcid As Integer = 0
            cultureLcid = oCulInfo.LCID
            StrLanguage = mGetLanguageText(cultureLcid.ToString)

        End If

        ' Falls back from the saved language or the system culture to English (1033), then to
        ' the first name in the sorted list.
        If Not Search_LCID_Text(StrLanguage) Then

            StrLanguage = mGetLanguageText("1033")
            If Not Search_LCID_Text(StrLanguage) Then
                ' SetComboList adds English when no folder yields a language, so the list normally
                ' has an item 0 here.
                StrLanguage = cmbLanguage.Items.Item(0).ToString
            End If

        End If
        ' Assigning a string to SelectedItem selects the item that is equal to it.
        cmbLanguage.SelectedItem = StrLanguage

    End Sub

    ''' <summary>
    ''' Comboに指定した文字列が存在するかチェックする関数
    ''' </summary>
    ''' <param name="searchStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Search_LCID_Text(ByVal searchStr As String) As Boolean
        Dim i As Integer

        For i = 0 To cmbLanguage.Items.Count - 1
            ' Case-sensitive ordinal comparison against the display names added by SetComboList.
            If cmbLanguage.Items.Item(i).ToString.Equals(searchStr) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' OKボタン押下イベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub butOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOk.Click
        ' The display name is mapped back to its LCID and saved as at least four uppercase hex
        ' digits, so 1041 becomes "0411", the same form that is read back on load. A name with no
        ' matching culture gives -1.
        gClsLanguage.SetLCID(Format(mGetLCID(cmbLanguage.SelectedItem.ToString), "X4"))

        Me.Close()
    End Sub

    ''' <summary>
    ''' LCIDから言語名を取得する処理
    ''' </summary>
    ''' <param name="strLanguageLcid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function mGetLanguageText(ByVal strLanguageLcid As String) As String
        Dim strRet As String
        strRet = ""
        Dim objCulture As CultureInfo
        Try
            For Each objCulture In mCulturList
                ' CInt throws on text that is not a number, such as an empty string. The catch
                ' below turns that into an empty result, which callers treat as no language found.
                If objCulture.LCID = CInt(strLanguageLcid) Then
                    strRet = objCulture.DisplayName
                    Exit For
                End If
            Next
        Catch ex As Exception
            ''例外が発生しても何もしない
        Finally
            ''終了処理
        End Try

        Return strRet

    End Function

    ''' <summary>
    ''' 言語名からLCIDを取得する処理
    ''' </summary>
    ''' <param name="strLanguage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function mGetLCID(ByVal strLanguage As String) As Integer
        Dim objCulture As CultureInfo
        Dim intRet As Integer
        intRet = -1
        Try
            For Each objCulture In mCulturList
                ' String.Compare is case-sensitive and culture-aware here; only equality matters,
                ' and the first matching culture supplies the LCID.
                If 0 = String.Compare(objCulture.DisplayName, strLanguage) Then
                    intRet = objCulture.LCID
                    Exit For
                End If
            Next

        Catch ex As Exception
            ''例外が発生しても何もしない
        Finally
            ''終了処理
        End Try
        Return intRet
    End Function

    ''' <summary>
    ''' コンボボックス用の項目作成
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetComboList()

        Try          ''例外が発生するかもしれない処理

            'ローカル変数定義
            Dim strLCTpath As String        'Languageフォルダのパス
            Dim strDir() As String          '言語フォルダの配列
            Dim tmpLcid As String           'LCID一時格納
            Dim i As Integer
            Dim n As Integer

            tmpLcid = ""        'LCID一時格納 初期化 
            cmbLanguage.Items.Clear()       'コンボボックスをクリア

            ' This is resolved against the executable folder, not the current working directory.
            strLCTpath = Path.Combine(My.Application.Info.DirectoryPath, "Language")

            '起動パス下Languageフォルダにある言語フォルダの一覧を取得
            strDir = Directory.GetDirectories(strLCTpath, "*", SearchOption.TopDirectoryOnly)

            For i = 0 To strDir.Length - 1
                'フォルダ名からLCIDを取得
                n = -1
                ' Folder names are read as hex LCIDs, so "0409" gives 1033 and then its display
                ' name. Names that do not parse are skipped.
                If Int32.TryParse(Path.GetFileName(strDir(i)), Globalization.NumberStyles.HexNumber, Nothing, n) Then

                    'LCID→言語変換
                    tmpLcid = mGetLanguageText(n.ToString)


                    ' An empty string means no culture has that LCID, which keeps unknown folders
                    ' out of the list.
                    If Not tmpLcid.Equals("") Then
                        'コンボボックスに言語名を追加
                        cmbLanguage.Items.Add(tmpLcid)
                    End If
                End If

            Next

            '対応言語が取得できなかった場合
            If cmbLanguage.Items.Count <= 0 Then
                'デフォルト言語をセット

                tmpLcid = mGetLanguageText("1033")
                cmbLanguage.Items.Add(tmpLcid)
                cmbLanguage.SelectedItem = tmpLcid
            End If

        Catch ex As Exception
            ' Reached when, for example, the Language folder does not exist and GetDirectories
            ' throws. The list is then reset to English alone.
            Try
                '英語セット

                Dim strReturn As String
                strReturn = mGetLanguageText("1033")

                cmbLanguage.Items.Clear()       'コンボボックスをクリア
                cmbLanguage.Items.Add(strReturn)
                cmbLanguage.SelectedItem = strReturn
            Catch ex1 As Exception
                ''例外が発生しても何もしない
            End Try
        Finally
            ''終了処理
        End Try

    End Sub

End Class
