''' <summary>
''' Holds one measurement item's attributes, all as strings, each starting as the empty string from
''' its default constant. ClsModelInfoData.LoadData creates one per item ID, fills it from the list
''' returned by gClsModelInfo.GetMeasureItem, and stores it in a ClsModel keyed by ItemID.
''' MultiplierRegisterAddress is not taken from that list. LoadData copies it from the model's
''' ClsMultiplierItem when MultiplierID matches one, and otherwise it stays empty.
''' </summary>
Public Class ClsMeasureItem

    '----------------------------------------------------------------
    '   定数
    '----------------------------------------------------------------

    Private Const C_ITEMID_DEF As String = ""                               ' 計測アイテムID
    ''' <summary>
    ''' Every default is an empty string, so an item whose attribute list was too short still
    ''' reports empty strings rather than Nothing.
    ''' </summary>
    Private Const C_NAME_DEF As String = ""                                 ' 名前
    Private Const C_REGISTER_ADDRESS_DEF As String = ""                     ' レジスタアドレス
    Private Const C_REGISTER_LENGTH_DEF As String = ""                      ' レジスタ長
    Private Const C_MEASURET_TYPE_DEF As String = ""                        ' 計測種別
    Private Const C_UNIT_DEF As String = ""                                 ' 単位
    Private Const C_MULTIPLIER_DEF As String = ""                           ' 倍率
    Private Const C_MAXIMUM_COUNT_VALUE_DEF As String = ""                  ' カウントの最大値
    Private Const C_OVERFLOW_CHECK_DEF As String = ""                       ' オーバーフローチェック

    '----------------------------------------------------------------
    '   メンバー変数
    '----------------------------------------------------------------

    Private mItemID As String                                   ' 計測アイテムID
    Private mName As String                                     ' 名前
    Private mRegisterAddress As String                          ' レジスタアドレス
    Private mRegisterLength As String                           ' レジスタ長
    Private mMeasureType As String                              ' 計測種別
    Private mUnit As String                                     ' 単位
    ''' <summary>
    ''' Holds the key of an entry in the owning ClsModel's multiplier table, not a multiplier value.
    ''' </summary>
    Private mMultiplierId As String                             ' 倍率ID
    ''' <summary>
    ''' Filled during loading from the matching ClsMultiplierItem's RegisterAddress. It has no slot
    ''' in the measure item attribute list.
    ''' </summary>
    Private mMultiplierRegisterAddress As String                ' 倍率のレジスタアドレス
    ''' <summary>
    ''' Count limits and the overflow flag are kept as raw strings, and this class does no numeric
    ''' parsing or validation.
    ''' </summary>
    Private mMaximumCountValue As String                        ' カウントの最大値
    Private mOverflowCheck As String                            ' オーバーフローチェック

    '****************************************************************
    '   機能:   コンストラクタ
    '   引数:   なし
    '   戻値:   なし
    '****************************************************************
    Public Sub New()
        mItemID = C_ITEMID_DEF
        mName = C_NAME_DEF
        mRegisterAddress = C_REGISTER_ADDRESS_DEF
        mRegisterLength = C_REGISTER_LENGTH_DEF
        mMeasureType = C_MEASURET_TYPE_DEF
        mUnit = C_UNIT_DEF
        mMultiplierId = C_MULTIPLIER_DEF
        ' The multiplier address reuses the register address default, which is also an empty
        ' string.
        mMultiplierRegisterAddress = C_REGISTER_ADDRESS_DEF
        mMaximumCountValue = C_MAXIMUM_COUNT_VALUE_DEF
        mOverflowCheck = C_OVERFLOW_CHECK_DEF
    End Sub

    ''' <summary>
    ''' ClsModel.AddMeasureItem uses ItemID as the Hashtable key. Changing it after the item is
    ''' stored does not move the entry.
    ''' </summary>
    Public Property ItemID As String
        Get
            Return mItemID
        End Get
        Set(value As String)
            mItemID = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return mName
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property

    Public Property RegisterAddress As String
        Get
            Return mRegisterAddress
        End Get
        Set(value As String)
            mRegisterAddress = value
        End Set
    End Property

    Public Property RegisterLength As String
        Get
            Return mRegisterLength
        End Get
        Set(value As String)
            mRegisterLength = value
        End Set
    End Property

    Public Property MeasureType As String
        Get
            Return mMeasureType
        End Get
        Set(value As String)
            mMeasureType = value
        End Set
    End Property

    Public Property Unit As String
        Get
            Return mUnit
        End Get
        Set(value As String)
            mUnit = value
        End Set
    End Property

    Public Property MultiplierID As String
        Get
            Return mMultiplierId
        End Get
        Set(value As String)
            mMultiplierId = value
        End Set
    End Property

    Public Property MultiplierRegisterAddress As String
        Get
            Return mMultiplierRegisterAddress
        End Get
        Set(value As String)
            mMultiplierRegisterAddress = value
        End Set
    End Property

    Public Property MaximumCountValue As String
        Get
            Return mMaximumCountValue
        End Get
        Set(value As String)
            mMaximumCountValue = value
        End Set
    End Property

    Public Property OverflowCheck As String
        Get
            Return mOverflowCheck
        End Get
        Set(value As String)
            mOverflowCheck = value
        End Set
    End Property

    '----End of Class
End Class
