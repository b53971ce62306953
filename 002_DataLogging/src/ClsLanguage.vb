' Keeps a four-character hexadecimal language code in memory, loads it from the first line of a
' UTF-8 file and writes it back out. ReadFileData and SetLCID apply the same check before
' replacing the held code, so a rejected value leaves the previous one in place. WriteFileData
' saves whatever is held, and GetLCID returns that same value.
Imports System.IO
Imports System.Text

Public Class ClsLanguage

#Region "メンバ変数"
    Private mstrLcId As String = "" '言語コード

#End Region

#Region "ファイルアクセス"
    ''' <summary>
    ''' 言語コードを読み込む
    ''' </summary>
    Public Function ReadFileData(ByVal strFname As String) As Integer

        ' Result codes: 0 means a valid code was loaded, 1 that the file is absent, and 2 that the
        ' file is empty, invalid or unreadable. 2 stays the result unless validation passes.
        Dim intRet As Integer = 2
        Dim intLcd As Integer = 0

        Try

            Dim srVer As StreamReader
            Dim strLcd As String = ""

            If Not File.Exists(strFname) Then
                Return 1
            Else
                srVer = New StreamReader(strFname, Encoding.GetEncoding("UTF-8"))
                ' The loop exits after its first pass, so only the first line is examined and an
                ' empty file fails validation.
                Do While srVer.EndOfStream = False
                    strLcd = srVer.ReadLine
                    Exit Do
                Loop
                srVer.Close()

                ' Both a hexadecimal parse and a length of exactly four are required: "1A2B" is
                ' accepted, "12345" fails the length test and "12G4" fails the parse.
                If Integer.TryParse(strLcd, Globalization.NumberStyles.HexNumber, Nothing, intLcd) = True Then
                    If 4 = strLcd.Length Then
                        mstrLcId = strLcd
                        intRet = 0
                    End If
                End If

            End If
        Catch oExcept As Exception
        Finally
        End Try

        Return intRet

    End Function

    ''' <summary>
    ''' 言語コードを書き込む
    ''' </summary>
    Public Function WriteFileData(ByVal strFname As String) As Boolean

        Dim bRet As Boolean = False
        Try
            Dim srLcd As New StreamWriter(strFname, False, Encoding.GetEncoding("UTF-8"))

            ' Write rather than WriteLine, and overwriting earlier content, leave the file as a
            ' single line that ReadFileData reads back. Any exception gives False.
            srLcd.Write(mstrLcId)
            srLcd.Close()

            bRet = True

        Catch oExcept As Exception
        Finally
        End Try

        Return bRet

    End Function
#End Region

#Region "言語コード"
    ''' <summary>
    ''' 言語コードを取得する
    ''' </summary>
    Public Function GetLCID() As String

        Dim strRet As String = ""

        Try
            strRet = mstrLcId
        Catch oExcept As Exception
        Finally
        End Try

        Return strRet

    End Function

    ''' <summary>
    ''' 言語コードを設定する
    ''' </summary>
    Public Function SetLCID(ByVal strLcId As String) As Boolean

        Dim bRet As Boolean = False

        Try
            Dim intLcd As Integer = 0
            ' Same rule as ReadFileData, so a rejected value returns False and keeps the code
            ' already held.
            If Integer.TryParse(strLcId, Globalization.NumberStyles.HexNumber, Nothing, intLcd) = True Then
                If 4 = strLcId.Length Then
                    mstrLcId = strLcId
                    bRet = True
                End If

            End If

        Catch oExcept As Exception
        Finally
        End Try

        Return bRet

    End Function
#End Region

End Class
