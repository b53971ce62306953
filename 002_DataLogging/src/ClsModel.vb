''' <summary>
''' モデルクラス
''' </summary>
''' <remarks></remarks>
Public Class ClsModel

    Private Const C_PRODUCTNAME_INDEX As Integer = 0    'インデックス：商品名
    Private Const C_MODELNAME_INDEX As Integer = 1      'インデックス：型番・入力値

    ''' <summary>
    ''' Keyed by ItemID. Adding an item whose ID is already present replaces it.
    ''' </summary>
    Private mMultiplierItems As Hashtable            '登録されている乗数項目(Key：項目ID Value:ClsMultiplierItem)
    ''' <summary>
    ''' Same rule as mMultiplierItems: one measure item per ItemID, and the last one added wins.
    ''' </summary>
    Private mMeasureItems As Hashtable               '登録されている測定項目(Key：項目ID Value:ClsMeasureItem)
    Private mModelCode As String                     'モデルコード
    Private mProductName As String                   '商品名
    Private mModelName As String                     '型番

    ''' <summary>
    ''' モデルコード
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ModelCode() As String
        Get
            Return mModelCode
        End Get
        Set(ByVal value As String)
            ' ClsModelInfoData stores the model under this code when it is added. Changing it
            ' afterwards does not move the entry to a new key.
            mModelCode = value
        End Set
    End Property

    ''' <summary>
    ''' 商品名
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ProductName() As String
        Get
            Return mProductName
        End Get
        Set(ByVal value As String)
            mProductName = value
        End Set
    End Property

    ''' <summary>
    ''' 型番
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ModelName() As String
        Get
            Return mModelName
        End Get
        Set(ByVal value As String)
            mModelName = value
        End Set
    End Property

    ''' <summary>
    ''' 乗数項目コレクション
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MultiplierItems() As Hashtable
        Get
            ' Returns the live table, so callers can change it directly and bypass
            ' AddMultiplierItem.
            Return mMultiplierItems
        End Get
    End Property

    ''' <summary>
    ''' 項目コレクション
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MeasureItems() As Hashtable
        Get
            Return mMeasureItems
        End Get
    End Property

    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <param name="strModelCode">[I/ ]:モデルコード</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strModelCode As String)
        mMultiplierItems = New Hashtable
        mMeasureItems = New Hashtable

        mModelCode = strModelCode
        ' Empty strings, so the names read as "" until they are assigned.
        mProductName = ""
        mModelName = ""
    End Sub

    ''' <summary>
    ''' 乗数項目を取得
    ''' </summary>
    ''' <param name="itemID">[I/ ]:項目ID</param>
    ''' <returns>項目</returns>
    ''' <remarks></remarks>
    Public Function GetMultiplierItem(ByVal itemID As String) As ClsMultiplierItem
        ' Returns Nothing for a null or unknown ID. LoadData relies on this to leave a measure
        ' item without a multiplier address.
        If itemID IsNot Nothing AndAlso MultiplierItems.ContainsKey(itemID) = True Then
            Return CType(MultiplierItems(itemID), ClsMultiplierItem)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' 乗数項目追加
    ''' </summary>
    ''' <param name="item">[I/ ]:項目</param>
    ''' <remarks></remarks>
    Public Sub AddMultiplierItem(ByVal item As ClsMultiplierItem)
        If item IsNot Nothing Then
            ' A null item is ignored.
            If mMultiplierItems.ContainsKey(item.ItemID) = True Then
                mMultiplierItems(item.ItemID) = item
            Else
                mMultiplierItems.Add(item.ItemID, item)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 項目を取得
    ''' </summary>
    ''' <param name="itemID">[I/ ]:項目ID</param>
    ''' <returns>項目</returns>
    ''' <remarks></remarks>
    Public Function GetMesureItem(ByVal itemID As String) As ClsMeasureItem
        ' Returns Nothing for a null or unknown ID instead of raising.
        If itemID IsNot Nothing AndAlso mMeasureItems.ContainsKey(itemID) = True Then
            Return CType(mMeasureItems(itemID), ClsMeasureItem)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' 項目追加
    ''' </summary>
    ''' <param name="item">[I/ ]:項目</param>
    ''' <remarks></remarks>
    Public Sub AddMeasureItem(ByVal item As ClsMeasureItem)
        If item IsNot Nothing Then
            If mMeasureItems.ContainsKey(item.ItemID) = True Then
                mMeasureItems(item.ItemID) = item
            Else
                mMeasureItems.Add(item.ItemID, item)
            End If
        End If
    End Sub

End Class
