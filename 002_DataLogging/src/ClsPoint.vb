''' <summary>
''' ポイントクラス
''' </summary>
''' <remarks></remarks>
Public Class ClsPoint

#Region "出力データ定数"
    ''' <summary>
    ''' Every default is an empty string. ClsConfigInfoData.LoadData leaves these values in place
    ''' when a point's data list has fewer than nine entries, so such a point carries only its
    ''' PointID.
    ''' </summary>
    Private Const C_POINTID_DEF As String = ""                                          'デフォルト値：ポイントID
    Private Const C_NAME_DEF As String = ""                                             'デフォルト値：名前
    Private Const C_MEASURE_ITEMID_DEF As String = ""                                   'デフォルト値:計測項目ID
    Private Const C_REGISTER_ADDRESS_DEF As String = ""                                 'デフォルト値：レジスタアドレス
    Private Const C_REGISTER_LENGTH_DEF As String = ""                                  'デフォルト値：レジスタ長
    Private Const C_MEASURET_TYPE_DEF As String = ""                                    'デフォルト値：測定タイプ
    Private Const C_UNIT_DEF As String = ""                                             'デフォルト値：単位
    Private Const C_MULTIPLIER_DEF As String = ""                                       'デフォルト値：乗数
    Private Const C_NUMDECIMAL_PLACE_DEF As String = ""                                 'デフォルト値：小数点表示桁数
    Private Const C_MAXIMUM_COUNT_VALUE_DEF As String = ""                              'デフォルト値:最大カウント値

#End Region

    ''' <summary>
    ''' PointID is the key that ClsTerminal.addPoint uses; changing it after the point has been
    ''' added does not re-key the terminal's dictionary.
    ''' </summary>
    Private mPointID As String                                                          'ポイントID
    Private mName As String                                                             '名前
    ''' <summary>
    ''' Holds the measure item ID given for this point in the configuration, as text.
    ''' </summary>
    Private mMeasureItemId As String                                                    '計測項目ID
    ''' <summary>
    ''' Register address and length are kept as text exactly as read, so callers must convert them
    ''' before any numeric use; a length of "2" stays the string "2".
    ''' </summary>
    Private mRegisterAddress As String                                                  'レジスタアドレス
    Private mRegisterLength As String                                                   'レジスタ長
    ''' <summary>
    ''' The measure type is text. To compare it with ClsConfigInfoData.C_MEASURETYPE_INSTANT_VALUE
    ''' (0) or C_MEASURETYPE_ESTIMATE_VALUE (1), it must first be converted to an integer.
    ''' </summary>
    Private mMeasureType As String                                                      '測定タイプ
    Private mUnit As String                                                             '単位
    ''' <summary>
    ''' Holds the point's multiplier value from the configuration, whereas ClsMeasureItem keeps a
    ''' multiplier item ID and its register address.
    ''' </summary>
    Private mMultiplier As String                                                       '乗数
    ''' <summary>
    ''' The number of decimal places for display, kept as text.
    ''' </summary>
    Private mNumDecimalPlace As String                                                  '小数点表示桁数
    Private mMaximumCountValue As String                                                '最大カウント値

    '機能     : 初期化
    '引数     : なし
    '戻り値   : なし
    '機能説明 : メンバ変数の初期化を行う
    '備考     : 
    Public Sub New()
        ' Each field is set from its constant, so every property returns "" rather than Nothing
        ' until a value is assigned.
        mPointID = C_POINTID_DEF
        mName = C_NAME_DEF
        mMeasureItemId = C_MEASURE_ITEMID_DEF
        mRegisterAddress = C_REGISTER_ADDRESS_DEF
        mRegisterLength = C_REGISTER_LENGTH_DEF
        mMeasureType = C_MEASURET_TYPE_DEF
        mUnit = C_UNIT_DEF
        mMultiplier = C_MULTIPLIER_DEF
        mNumDecimalPlace = C_NUMDECIMAL_PLACE_DEF
        mMaximumCountValue = C_MAXIMUM_COUNT_VALUE_DEF
    End Sub

#Region "プロパティ"
    ''' <summary>
    ''' ポイントID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PointID() As String
        Get
            Return mPointID
        End Get
        Set(ByVal value As String)
            ' The setters store values unchanged with no validation, so an assigned Nothing is
            ' returned as is by the getter.
            mPointID = value
        End Set
    End Property

    ''' <summary>
    ''' 名前
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    ''' <summary>
    ''' 計測項目ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MeasureItemId() As String
        Get
            Return mMeasureItemId
        End Get
        Set(ByVal value As String)
            mMeasureItemId = value
        End Set
    End Property

    ''' <summary>
    ''' レジスタアドレス
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RegisterAddress() As String
        Get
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
            Return mRegisterLength
        End Get
        Set(ByVal value As String)
            mRegisterLength = value
        End Set
    End Property

    ''' <summary>
    ''' 測定タイプ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MeasureType() As String
        Get
            Return mMeasureType
        End Get
        Set(ByVal value As String)
            mMeasureType = value
        End Set
    End Property

    ''' <summary>
    ''' 単位
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Unit() As String
        Get
            Return mUnit
        End Get
        Set(ByVal value As String)
            mUnit = value
        End Set
    End Property

    ''' <summary>
    ''' 乗数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Multiplier() As String
        Get
            Return mMultiplier
        End Get
        Set(ByVal value As String)
            mMultiplier = value
        End Set
    End Property

    ''' <summary>
    ''' 小数点表示桁数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NumDecimalPlace() As String
        Get
            Return mNumDecimalPlace
        End Get
        Set(ByVal value As String)
            ' The value is not checked against any digit range here.
            mNumDecimalPlace = value
        End Set
    End Property

    ''' <summary>
    ''' 最大カウント値
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaximumCountValue() As String
        Get
            Return mMaximumCountValue
        End Get
        Set(ByVal value As String)
            ' The maximum count value is kept as the text that was read, without parsing.
            mMaximumCountValue = value
        End Set
    End Property
#End Region

End Class
