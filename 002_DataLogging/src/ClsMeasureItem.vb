''' <summary>
''' 測定項目クラス
''' </summary>
''' <remarks></remarks>
Public Class ClsMeasureItem

#Region "出力データ定数"
    ''' <summary>
    ''' Every default is an empty string, so a new item holds "" rather than Nothing in each field.
    ''' ClsModelInfoData.LoadData leaves these values in place when an item's data list has fewer
    ''' than seven entries.
    ''' </summary>
    Private Const C_ITEMID_DEF As String = ""                           'デフォルト値：項目ID
    Private Const C_NAME_DEF As String = ""                              'デフォルト値：項目名
    Private Const C_REGISTER_ADDRESS_DEF As String = ""                   'デフォルト値：Registerアドレス
    Private Const C_REGISTER_LENGTH_DEF As String = ""                    'デフォルト値：Registerの長さ
    Private Const C_MEASURET_TYPE_DEF As String = ""                      'デフォルト値：測定タイプ
    Private Const C_UNIT_DEF As String = ""                               'デフォルト値：単位
    Private Const C_MULTIPLIER_DEF As String = ""                         'デフォルト値：乗数
    Private Const C_MAXIMUM_COUNT_VALUE_DEF As String = ""                'デフォルト値：最大カウント値

#End Region

    ''' <summary>
    ''' ItemID is the key under which ClsModel.AddMeasureItem stores the item. The empty default
    ''' keeps that key from being Nothing, which a Hashtable key must not be.
    ''' </summary>
    Private mItemID As String                                           '項目ID
    Private mName As String                                             '項目名
    Private mRegisterAddress As String                                  'Registerアドレス
    Private mRegisterLength As String                                   'Registerの長さ
    Private mMeasureType As String                                      '測定タイプ
    Private mUnit As String                                             '単位

    ''' <summary>
    ''' Holds the ID of a multiplier item in the same model, not a numeric multiplier.
    ''' </summary>
    Private mMultiplierId As String '[/ ]:乗数項目ID
    ''' <summary>
    ''' Filled by ClsModelInfoData.LoadData from the matching ClsMultiplierItem. It stays "" when
    ''' the multiplier ID is empty or matches no loaded multiplier item.
    ''' </summary>
    Private mMultiplierRegisterAddress As String                        '乗数項目のRegisterアドレス
    Private mMaximumCountValue As String                                '最大カウント値

    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        mItemID = C_ITEMID_DEF
        mName = C_NAME_DEF
        mRegisterAddress = C_REGISTER_ADDRESS_DEF
        mRegisterLength = C_REGISTER_LENGTH_DEF
        mMeasureType = C_MEASURET_TYPE_DEF
        mUnit = C_UNIT_DEF
        ' Both multiplier fields take the same empty default.
        mMultiplierId = C_MULTIPLIER_DEF
        mMultiplierRegisterAddress = C_MULTIPLIER_DEF
        mMaximumCountValue = C_MAXIMUM_COUNT_VALUE_DEF
    End Sub

#Region "プロパティ"
    ''' <summary>
    ''' 項目ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ItemID() As String
        Get
            Return mItemID
        End Get
        Set(ByVal value As String)
            ' Changing the ID after the item has been added to a ClsModel does not move it to a
            ' new key in that model's Hashtable.
            mItemID = value
        End Set
    End Property

    ''' <summary>
    ''' 項目名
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
    ''' Registerアドレス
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
    ''' Registerの長さ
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
            ' The measure type is stored as text; comparing it with the integer constants in
            ' ClsConfigInfoData needs a conversion first.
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
    ''' 乗数の項目ID
    ''' </summary> 
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MultiplierID() As String
        Get
            Return mMultiplierId
        End Get
        Set(ByVal value As String)
            ' Setting a new multiplier ID does not refresh MultiplierRegisterAddress; only
            ' LoadData pairs the two.
            mMultiplierId = value
        End Set
    End Property

    ''' <summary>
    ''' 乗数項目のRegisterアドレス
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MultiplierRegisterAddress() As String
        Get
            Return mMultiplierRegisterAddress
        End Get
        Set(ByVal value As String)
            mMultiplierRegisterAddress = value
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
