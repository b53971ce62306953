''' <summary>
''' Holds one measurement point's settings, all as strings, each starting as the empty string from
''' its default constant. A ClsTerminal keeps its points in a dictionary keyed by PointID. Compared
''' with ClsMeasureItem, it adds a point ID, a measure item ID, a decimal place count and a circuit
''' number. It has a Multiplier field instead of MultiplierID and MultiplierRegisterAddress, and it
''' has no overflow flag.
''' </summary>
Public Class ClsPoint

    '----------------------------------------------------------------
    '   定数
    '----------------------------------------------------------------

    Private Const C_POINTID_DEF As String = ""                              ' ポイントID
    ''' <summary>
    ''' Every default is an empty string, so a freshly created point never returns Nothing from its
    ''' properties.
    ''' </summary>
    Private Const C_NAME_DEF As String = ""                                 ' 名前
    Private Const C_MEASURE_ITEMID_DEF As String = ""                       ' 計測アイテムID
    Private Const C_REGISTER_ADDRESS_DEF As String = ""                     ' レジスタアドレス
    Private Const C_REGISTER_LENGTH_DEF As String = ""                      ' レジスタ長
    Private Const C_MEASURET_TYPE_DEF As String = ""                        ' 計測種別
    Private Const C_UNIT_DEF As String = ""                                 ' 単位
    Private Const C_MULTIPLIER_DEF As String = ""                           ' 倍率
    Private Const C_NUMDECIMAL_PLACE_DEF As String = ""                     ' 小数点以下桁数
    Private Const C_MAXIMUM_COUNT_VALUE_DEF As String = ""                  ' カウントの最大値
    Private Const C_CIRCUIT_NO_DEF As String = ""                           ' 回路番号

    '----------------------------------------------------------------
    '   メンバー変数
    '----------------------------------------------------------------

    Private mPointID As String                                  ' ポイントID
    Private mName As String                                     ' 名前
    ''' <summary>
    ''' Holds a measure item ID as text; this class does not check it against any loaded model.
    ''' </summary>
    Private mMeasureItemId As String                            ' 計測アイテムID
    Private mRegisterAddress As String                          ' レジスタアドレス
    Private mRegisterLength As String                           ' レジスタ長
    Private mMeasureType As String                              ' 計測種別
    Private mUnit As String                                     ' 単位
    ''' <summary>
    ''' Unlike ClsMeasureItem, the point keeps a single Multiplier string, with no separate register
    ''' address for it.
    ''' </summary>
    Private mMultiplier As String                               ' 倍率
    ''' <summary>
    ''' The decimal place count is stored as a string, and this class does no numeric parsing, range
    ''' check or rounding.
    ''' </summary>
    Private mNumDecimalPlace As String                          ' 小数点以下桁数
    Private mMaximumCountValue As String                        ' カウントの最大値
    ''' <summary>
    ''' The circuit number is also plain text with no validation.
    ''' </summary>
    Private mCircuitNo As String                                ' 回路番号

    '****************************************************************
    '   機能:   コンストラクタ
    '   引数:   なし
    '   戻値:   なし
    '****************************************************************
    Public Sub New()
        ' All eleven fields are set from their empty defaults here.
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
        mCircuitNo = C_CIRCUIT_NO_DEF
    End Sub

    ''' <summary>
    ''' ClsTerminal.addPoint uses PointID as the dictionary key. Changing it after the point is
    ''' added does not re-key the entry, so getPoint with the new ID will not find it.
    ''' </summary>
    Public Property PointID As String
        Get
            Return mPointID
        End Get
        Set(value As String)
            mPointID = value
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

    Public Property MeasureItemId As String
        Get
            Return mMeasureItemId
        End Get
        Set(value As String)
            mMeasureItemId = value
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

    Public Property Multiplier As String
        Get
            Return mMultiplier
        End Get
        Set(value As String)
            mMultiplier = value
        End Set
    End Property

    Public Property NumDecimalPlace As String
        Get
            Return mNumDecimalPlace
        End Get
        Set(value As String)
            mNumDecimalPlace = value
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

    Public Property CircuitNo As String
        Get
            Return mCircuitNo
        End Get
        Set(value As String)
            mCircuitNo = value
        End Set
    End Property

    '----End of Class
End Class
