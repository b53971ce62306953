''' <summary>
''' Keeps one register definition as five text fields (address, length, name, read function and
''' write function). The properties store these fields without checking them; they are validated
''' only when CheckData or one of the Check methods runs. CheckData calls those checks in a fixed
''' order and stops at the first failure, and each check parses the text through ClsDataTools
''' helpers and tests a range. Clone builds a new ClsRegister and fills it through CopyTo, while
''' CompareData tests the same five fields for exact equality. The length limit is held in the
''' protected mMaxRegisterLength, which defaults to 2, so a derived class can change the upper bound
''' that CheckRegisterLength uses.
''' </summary>
Public Class ClsRegister

    ''' <summary>
    ''' These are the bounds that CheckRegisterAddress passes to ClsDataTools.CheckRange; &amp;HFFFF
    ''' is 65535, the largest 16-bit value.
    ''' </summary>
    Public Const C_MIN_REGISTER_ADDRESS = &H0
    Public Const C_MAX_REGISTER_ADDRESS = &HFFFF

    ''' <summary>
    ''' This is the limit CheckRegisterName passes to ClsDataTools.CheckString, and it is the only
    ''' test applied to a name.
    ''' </summary>
    Public Const C_MAX_REGNAME_LENGTH = 40

    ''' <summary>
    ''' デフォルト最大レジスタ長
    ''' </summary>
    ''' <remarks></remarks>
    Protected mMaxRegisterLength As Integer = 2

    ''' <summary>
    ''' レジスタアドレス
    ''' </summary>
    ''' <remarks></remarks>
    Private mRegisterAddress As String = ""
    ''' <summary>
    ''' レジスタ長
    ''' </summary>
    ''' <remarks></remarks>
    Private mRegisterLength As String = ""
    ''' <summary>
    ''' レジスタ名
    ''' </summary>
    ''' <remarks></remarks>
    Private mRegisterName As String = ""
    ''' <summary>
    ''' リードファンクション
    ''' </summary>
    ''' <remarks></remarks>
    Private mReadFunction As String = ""
    ''' <summary>
    ''' ライトファンクション
    ''' </summary>
    ''' <remarks></remarks>
    Private mWriteFunction As String = ""

    ''' <summary>
    ''' レジスタアドレス
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RegisterAddress() As String
        Get
            ' The setters accept any text, including text that fails the checks, so a value read
            ' here is known to be valid only after CheckData has returned True.
            Return mRegisterAddress
        End Get
        Set(ByVal value As String)
            mRegisterAddress = value
        End Set
    End Property
    ''' <summary>
    ''' レジスタ長
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RegisterLength() As String
        Get
            ' The length is held as text, not as a number; CheckRegisterLength parses it and tests
            ' it against the range 1 to mMaxRegisterLength.
            Return mRegisterLength
        End Get
        Set(ByVal value As String)
            mRegisterLength = value
        End Set
    End Property

    ''' <summary>
    ''' レジスタ名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RegisterName() As String
        Get
            Return mRegisterName
        End Get
        Set(ByVal value As String)
            mRegisterName = value
        End Set
    End Property
    ''' <summary>
    ''' リードファンクション
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReadFunction() As String
        Get
            Return mReadFunction
        End Get
        Set(ByVal value As String)
            mReadFunction = value
        End Set
    End Property
    ''' <summary>
    ''' ライトファンクション
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WriteFunction() As String
        Get
            Return mWriteFunction
        End Get
        Set(ByVal value As String)
            mWriteFunction = value
        End Set
    End Property

    ''' <summary>
    ''' クローン関数
    ''' </summary>
    ''' <returns>生成オブジェクト</returns>
    ''' <remarks></remarks>
    Public Function Clone() As ClsRegister
        ' Always creates a base ClsRegister, so the clone gets the default limit of 2 rather than
        ' any limit that a derived instance set.
        Clone = New ClsRegister
        Call CopyTo(Clone)
    End Function

    ''' <summary>
    ''' コピー関数
    ''' </summary>
    ''' <param name="desObj">コピー先のオブジェクト</param>
    ''' <remarks></remarks>
    Public Sub CopyTo(ByVal desObj As ClsRegister)

        ' Writes the private fields of desObj directly, which the language allows inside the same
        ' class; there is no Try here, so a Nothing desObj raises NullReferenceException to the
        ' caller.
        With Me
            desObj.mRegisterAddress = .mRegisterAddress
            desObj.mRegisterLength = .mRegisterLength
            desObj.mRegisterName = .mRegisterName
            desObj.mReadFunction = .mReadFunction
            ' mMaxRegisterLength is not copied, so the destination keeps its own length limit.
            desObj.mWriteFunction = .mWriteFunction
        End With

    End Sub

    ''' <summary>
    ''' データ比較
    ''' </summary>
    ''' <param name="desObj">比較データ保持オブジェクト</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompareData(ByVal desObj As ClsRegister) As Boolean
        ' The comparison is ordinal and case-sensitive through String.Equals, so "0A" and "0a"
        ' differ. Any exception, such as a Nothing desObj or a field on desObj that was set to
        ' Nothing, ends in the Catch and gives False.
        Try

            With Me
                'レジスタアドレス比較
                If Not desObj.mRegisterAddress.Equals(.mRegisterAddress) Then Return False
                'レジスタ長比較
                If Not desObj.mRegisterLength.Equals(.mRegisterLength) Then Return False
                'レジスタ名比較
                If Not desObj.mRegisterName.Equals(.mRegisterName) Then Return False
                'リードファンクション比較
                If Not desObj.mReadFunction.Equals(.mReadFunction) Then Return False
                'ライトファンクション比較
                If Not desObj.mWriteFunction.Equals(.mWriteFunction) Then Return False

            End With

            ' Reached only when all five fields are equal.
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CheckData データチェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckData() As Boolean
        ' The checks run in this order: address, length, name, read function, write function. The
        ' first check that fails returns False, and the later checks are not run.
        Try
            With Me
                'レジスタアドレスチェック
                If Not ClsRegister.CheckRegisterAddress(.mRegisterAddress) Then Return False
                'レジスタ長チェック
                If Not Me.CheckRegisterLength(.mRegisterLength) Then Return False
                'レジスタ名チェック
                If Not CheckRegisterName(.mRegisterName) Then Return False
                'リードファンクションチェック
                If Not CheckReadFunction(.mReadFunction) Then Return False
                'ライトファンクション
                If Not CheckWriteFunction(.mWriteFunction) Then Return False

            End With

            Return True
        Catch ex As Exception
            ' An exception from any check counts as invalid data.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' レジスタアドレスのデータチェック
    ''' </summary>
    ''' <param name="src">データ</param>
    ''' <returns>
    ''' True:エラーなし
    ''' False:エラーあり
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function CheckRegisterAddress(ByVal src As String) As Boolean
        ' Works in two steps: the text must parse as an Integer, and the value must then fall
        ' between C_MIN_REGISTER_ADDRESS and C_MAX_REGISTER_ADDRESS. For example, "100" parses to
        ' 100 and passes, "70000" parses but is out of range, and "abc" fails the parse.
        Dim IntData As Integer
        Try
            'レジスタアドレスは整数か
            If Not ClsDataTools.IntegerTryParse(src, IntData) Then Return False

            'レジスタアドレスは範囲外)
            If Not ClsDataTools.CheckRange(IntData, _
                                            C_MIN_REGISTER_ADDRESS, _
                                            C_MAX_REGISTER_ADDRESS _
                                            ) Then Return False

            'データ無しの場合はエラーなし
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' レジスタ長のデータチェック
    ''' </summary>
    ''' <param name="src">データ</param>
    ''' <returns>
    ''' True:エラーなし
    ''' False:エラーあり
    ''' </returns>
    ''' <remarks></remarks>
    Public Function CheckRegisterLength(ByVal src As String) As Boolean
        ' Unlike the other checks, this one is not Shared, because its upper bound is the
        ' instance's mMaxRegisterLength. With the default limit of 2, "1" and "2" pass while "0"
        ' and "3" fail.
        Dim IntData As Integer
        Try

            'レジスタ長は整数か
            If Not ClsDataTools.IntegerTryParse(src, IntData) Then Return False

            'レジスタ長は範囲外)
            If Not ClsDataTools.CheckRange(IntData, _
                                            1, _
                                            mMaxRegisterLength _
                                            ) Then Return False

            'データ無しの場合はエラーなし
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' レジスタ名のデータチェック
    ''' </summary>
    ''' <param name="src">データ</param>
    ''' <returns>
    ''' True:エラーなし
    ''' False:エラーあり
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function CheckRegisterName(ByVal src As String) As Boolean
        ' Only the length of the name is checked, with C_MAX_REGNAME_LENGTH as the limit.
        Try
            'レジスタ名は最大文字数よりも多い
            If Not ClsDataTools.CheckString(src, C_MAX_REGNAME_LENGTH) Then Return False

            'データ無しの場合はエラーなし
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' リードファンクションのデータチェック
    ''' </summary>
    ''' <param name="src">データ</param>
    ''' <returns>
    ''' True:エラーなし
    ''' False:エラーあり
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function CheckReadFunction(ByVal src As String) As Boolean
        ' After parsing, only 0 and 1 are accepted, so "1" passes and "2" fails.
        Dim IntData As Integer
        Try

            'ファンクションは整数か
            If Not ClsDataTools.IntegerTryParse(src, IntData) Then Return False

            'ファンクションは範囲外)
            If Not ClsDataTools.CheckRange(IntData, 0, 1) Then Return False

            'データ無しの場合はエラーなし
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' ライトファンクションのデータチェック
    ''' </summary>
    ''' <param name="src">データ</param>
    ''' <returns>
    ''' True:エラーなし
    ''' False:エラーあり
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function CheckWriteFunction(ByVal src As String) As Boolean
        ' Follows the same rule as CheckReadFunction: the text must be an integer from 0 to 1.
        Dim IntData As Integer
        Try

            'ファンクションは整数か
            If Not ClsDataTools.IntegerTryParse(src, IntData) Then Return False

            'ファンクションは範囲外)
            If Not ClsDataTools.CheckRange(IntData, 0, 1) Then Return False

            'データ無しの場合はエラーなし
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
