' Loads a UTF-8, tab-separated file of ID-to-text pairs into a sorted table and returns the text
' for a given ID, or an empty string when the ID has no entry. ReadFileData must succeed before
' GetStrings, SetTranslationForm or GetApplicationTitle can return anything but empty text.
' SetTranslationForm treats the Tag of a form, and of every nested control, as an ID and replaces
' each Text with the matching entry.
Imports System.IO
Imports System.Text

Public Class ClsStrings

    ''' <summary>
    ''' A valid ID has exactly C_ID_LEN characters, starts with C_ID and has two digits after it.
    ''' ChkStrings does not look at the last five characters, so "ID0000001" and "ID00ABCDE" both
    ''' pass.
    ''' </summary>
    Private Const C_ID As String = "ID"         'IDタグの先頭文字
    Private Const C_ID_LEN As Integer = 9       'IDタグの文字数

    ''' <summary>
    ''' Keys must be unique: a repeated ID makes Add throw, so ReadFileData returns False, and the
    ''' entries read before that line remain in the table.
    ''' </summary>
    Private mslStrings As SortedList(Of String, String)

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        '多言語文字列データ保持クラス作成
        mslStrings = New SortedList(Of String, String)
    End Sub

    ''' <summary>
    ''' 設定ファイル読込
    ''' </summary>
    ''' <param name="strFname">設定ファイルパス</param>
    ''' <returns>True:正常、False:異常</returns>
    ''' <remarks></remarks>
    Public Function ReadFileData(ByVal strFname As String) As Boolean
        ReadFileData = False

        Dim MyStrmReader As StreamReader = Nothing
        Try
            Dim strLineData As String = ""

            mslStrings.Clear()
            MyStrmReader = New StreamReader(strFname, System.Text.Encoding.GetEncoding("UTF-8"))

            'ファイル終端なしの場合
            If Not MyStrmReader.EndOfStream Then

                Do
                    'ファイル内容1行読込
                    strLineData = MyStrmReader.ReadLine()
                    ' A line such as "ID0000001<tab>Data Logging" splits into key and text, and
                    ' any fields after the second are ignored. A line without a tab clears the
                    ' table and rejects the whole file.
                    Dim Pkg() As String = Split(strLineData, vbTab)

                    '要素数が不足している場合
                    If Pkg.Length < 2 Then
                        mslStrings.Clear()
                        Return False
                    End If

                    'キー(IDタグ)を検証した結果が異常の場合
                    If Not ChkStrings(Pkg(0)) Then
                        mslStrings.Clear()
                        Return False
                    End If

                    ' Each entry must sit on one line of the file, so "[CRLF]" in the text stands
                    ' for a line break and is turned into vbCrLf here.
                    Dim strTempData As String = ""
                    '改行コードを文字列に変換
                    strTempData = Pkg(1).Replace("[CRLF]", vbCrLf)
                    'キーをsortedListに追加
                    mslStrings.Add(Pkg(0), strTempData)

                Loop Until MyStrmReader.EndOfStream

            Else
                'ファイルが空の場合
                Return False
            End If

            ReadFileData = True
        Catch ex As Exception
            Return False
        Finally
            ' Runs on every exit, including the early Returns, so the file is always released.
            If Not MyStrmReader Is Nothing Then
                MyStrmReader.Close()
            End If

        End Try
    End Function

    ''' <summary>
    ''' IDタグに一致するテキスト取得
    ''' </summary>
    ''' <param name="strStringsID">IDタグ</param>
    ''' <returns>テキスト</returns>
    ''' <remarks></remarks>
    Public Function GetStrings(ByVal strStringsID As String) As String
        ' An unknown ID makes IndexOfKey return -1, Values(-1) then throws, and the Catch leaves
        ' the result as "".
        GetStrings = ""

        Try
            If Not IsNothing(strStringsID) Then
                Dim Idx As Integer = mslStrings.IndexOfKey(strStringsID)
                GetStrings = mslStrings.Values(Idx)
            End If

        Catch ex As Exception

        Finally

        End Try
    End Function

    ''' <summary>
    ''' IDタグの検証
    ''' </summary>
    ''' <param name="strStringsID">IDタグ</param>
    ''' <returns>True:正常 False:異常</returns>
    ''' <remarks></remarks>
    Private Function ChkStrings(ByVal strStringsID As String) As Boolean
        ChkStrings = False

        Try
            Dim Result As Boolean = False
            Dim Templen As Integer = 0

            '文字数が間違っていたらFalse
            Templen = strStringsID.Length
            ' A Nothing ID makes .Length throw, and the empty Catch then leaves the result False.
            If Not C_ID_LEN = Templen Then Return False

            'IDタグが正しくなければfalse
            Dim strTemp As String = ""
            strTemp = strStringsID.Substring(0, 2)
            If Not 0 = String.Compare(strTemp, C_ID) Then Return False

            'IDタグの数字部が正しくなければfalse
            Dim strNum As String = ""
            Dim intNum As Integer = -1
            strNum = strStringsID.Substring(2, 2)
            Result = Integer.TryParse(strNum, intNum)

            ' After a successful parse, the range test can reject only a signed value such as
            ' "-1", because two characters never exceed 99.
            If Not Result Then Return False

            '数字部が範囲外ならfalse
            If (0 > intNum) Or (intNum > 99) Then Return False


            ChkStrings = True

        Catch ex As Exception

        Finally

        End Try
    End Function

    ''' <summary>
    ''' フォームに翻訳設定
    ''' </summary>
    ''' <param name="FormObject">フォームオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub SetTranslationForm(ByVal FormObject As Form)
        Try

            ' The Tag must be a String; any other type makes DirectCast throw. The recursive call
            ' sits in the same Try, so in that case none of the child controls are translated
            ' either. An ID that is not loaded sets the title to "".
            If Not FormObject.Tag Is Nothing Then
                Dim strStringsID As String = DirectCast(FormObject.Tag, String)
                Dim strTempData As String = Me.GetStrings(strStringsID)

                FormObject.Text = strTempData

            End If

            Me.SetTranslationControl(FormObject.Controls)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' フォームの各テキストボックスに翻訳設定
    ''' </summary>
    ''' <param name="ctrls">フォームのコントロールコレクション</param>
    ''' <remarks></remarks>
    Private Sub SetTranslationControl(ByRef ctrls As Control.ControlCollection)

        Try
            'コントロールを列挙
            For Each ctrl As Control In ctrls
                ' Every control with a Tag gets its Text replaced, with "" for unknown IDs. A
                ' non-string Tag throws, which ends the loop at this level and skips the remaining
                ' sibling controls.
                If Not ctrl.Tag Is Nothing Then
                    Dim strStringsID As String = DirectCast(ctrl.Tag, String)
                    Dim strTempData As String = Me.GetStrings(strStringsID)

                    ctrl.Text = strTempData


                End If

                If 0 < ctrl.Controls.Count Then
                    Me.SetTranslationControl(ctrl.Controls)
                End If

            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' アプリケーションタイトル取得
    ''' </summary>
    ''' <returns>アプリケーションタイトル</returns>
    ''' <remarks></remarks>
    Public Function GetApplicationTitle() As String
        GetApplicationTitle = ""
        Try
            ' The title is the entry under the fixed ID "ID0000001", or "" if no file has been
            ' loaded.
            GetApplicationTitle = GetStrings("ID0000001")
        Catch ex As Exception

        Finally

        End Try
    End Function

End Class
