''' <summary>
''' Pairs a multiplier's item ID with its register address, both as strings.
''' ClsModelInfoData.LoadData creates one for each entry that has a non-empty ID and address, and
''' stores it in a ClsModel keyed by ItemID, where measure items later read RegisterAddress.
''' </summary>
Public Class ClsMultiplierItem

    '----------------------------------------------------------------
    '   メンバー変数
    '----------------------------------------------------------------

    Private mItemID As String                                   ' 倍率のアイテムID
    Private mRegisterAddress As String                          ' 倍率のレジスタアドレス

    '****************************************************************
    '   機能:   コンストラクタ
    '   引数:   (In)  strItemID             ...  倍率のアイテムID
    '           (In)  strRegisterAddress    ...  倍率のレジスタアドレス
    '   戻値:   なし
    '****************************************************************
    Public Sub New(ByVal strItemID As String, ByVal strRegisterAddress As String)
        mItemID = strItemID
        mRegisterAddress = strRegisterAddress
    End Sub

    ''' <summary>
    ''' Changing ItemID after storage does not move the entry in the owning table.
    ''' </summary>
    Public Property ItemID As String
        Get
            Return mItemID
        End Get
        Set(value As String)
            mItemID = value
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

    '----End of Class
End Class
