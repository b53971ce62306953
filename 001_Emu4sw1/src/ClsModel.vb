''' <summary>
''' Groups one model's data: its code, product name and model name, plus two Hashtables keyed by
''' item ID, one holding ClsMultiplierItem and one holding ClsMeasureItem. ClsModelInfoData.LoadData
''' constructs it with the model code and sets the names. It adds the multipliers before the measure
''' items, so each measure item can look up its multiplier's register address through
''' GetMultiplierItem while it is being built. The Add methods replace an entry that has the same
''' ID. The Get methods return Nothing for a Nothing or unknown ID.
''' </summary>
Public Class ClsModel

    '----------------------------------------------------------------
    '   定数
    '----------------------------------------------------------------

    ' ArrayList(プロダクト名とモデル名)のインデックス定義
    Private Const C_PRODUCTNAME_INDEX As Integer = 0                        ' プロダクト名
    Private Const C_MODELNAME_INDEX As Integer = 1                          ' モデル名

    '----------------------------------------------------------------
    '   メンバー変数
    '----------------------------------------------------------------

    ' HashTableを定義 < 計測アイテムID　計測アイテム >
    Private mMultiplierItems As Hashtable                       ' 倍率
    ''' <summary>
    ''' Maps each measure item's ItemID to its ClsMeasureItem object.
    ''' </summary>
    Private mMeasureItems As Hashtable                          ' 計測アイテム
    ''' <summary>
    ''' ClsModelInfoData.AddModel uses this code as the key of its model table.
    ''' </summary>
    Private mModelCode As String                                ' モデルコード
    Private mProductName As String                              ' プロダクト名
    Private mModelName As String                                ' モデル名

    '----------------------------------------------------------------
    '   Public変数
    '----------------------------------------------------------------

    '****************************************************************
    '   機能:   モデルコードを設定する
    '   入力:   (In) value      モデルコード
    '   戻値:   なし
    '****************************************************************
    Public Property ModelCode As String
        Set(value As String)
            mModelCode = value
        End Set
        Get
            Return mModelCode
        End Get
    End Property
    '****************************************************************
    '   機能:   プロダクト名を設定する
    '   入力:   (In) value      プロダクト名
    '   戻値:   なし
    '****************************************************************
    Public Property ProductName As String
        Set(value As String)
            mProductName = value
        End Set
        Get
            Return mProductName
        End Get
    End Property

    '****************************************************************
    '   機能:   モデル名を設定する
    '   入力:   (In) value      モデル名
    '   戻値:   なし
    '****************************************************************
    Public Property ModelName As String
        Set(value As String)
            mModelName = value
        End Set
        Get
            Return mModelName
        End Get
    End Property

    '****************************************************************
    '   機能:   倍率リストを取得する
    '   入力:   (I/O) なし
    '   戻値:   Hashtable 倍率の情報
    '****************************************************************
    Public ReadOnly Property MultiplierItems As Hashtable
        Get
            ' Returns the live Hashtable, not a copy, so entries added or removed through it
            ' change this model directly.
            Return mMultiplierItems
        End Get
    End Property

    '****************************************************************
    '   機能:   計測アイテムリストを取得する
    '   入力:   (I/O) なし
    '   戻値:   Hashtable 計測アイテムのリスト
    '****************************************************************
    Public ReadOnly Property MeasureItems As Hashtable
        Get
            Return mMeasureItems
        End Get
    End Property

    '****************************************************************
    '   機能:   コンストラクタ
    '   引数:   (In)  strModelCode     ...  モデルコード
    '   戻値:   なし
    '****************************************************************
    Public Sub New(ByVal strModelCode As String)
        mMultiplierItems = New Hashtable
        mMeasureItems = New Hashtable
        ' Product and model names start empty until LoadData sets them.
        mModelCode = strModelCode
        mProductName = ""
        mModelName = ""
    End Sub

    '****************************************************************
    '   機能:   倍率アイテム情報の取得
    '   入力:   (In)  アイテムID
    '   戻値:   ClsMultiplierItem 倍率情報
    '****************************************************************
    Public Function GetMultiplierItem(ByVal itemID As String) As ClsMultiplierItem

        Dim mitem As ClsMultiplierItem = Nothing

        ' パラメータがNothingでないか、Hashtableの中にある場合のみキーを実行
        If Not (itemID Is Nothing) AndAlso MultiplierItems.ContainsKey(itemID) Then
            ' Lookups compare string keys exactly. For example, GetMultiplierItem("M1") returns
            ' Nothing unless an item with ItemID "M1" was added, and "m1" does not match it.
            mitem = CType(MultiplierItems(itemID), ClsMultiplierItem)
        End If

        Return mitem
    End Function

    '****************************************************************
    '   機能:   倍率アイテム情報の設定
    '   入力:   (In)  item      倍率アイテム情報
    '   戻値:   なし
    '****************************************************************
    Public Sub AddMultiplierItem(ByVal item As ClsMultiplierItem)

        ' A Nothing item is ignored without error. An item whose ItemID is Nothing cannot be
        ' stored, because Hashtable rejects a Nothing key with ArgumentNullException.
        If Not (item Is Nothing) Then

            ' Hashtableの中に引数のキーと同じものがある場合上書きする
            If (mMultiplierItems.ContainsKey(item.ItemID)) Then

                ' The last write wins: adding two items that both have ItemID "M1" leaves only the
                ' second one in the table.
                mMultiplierItems.Item(item.ItemID) = item

            Else

                ' Hashtableの中に引数のキーがない場合、項目追加

                mMultiplierItems.Add(item.ItemID, item)

            End If
        End If

    End Sub

    '****************************************************************
    '   機能:   計測アイテム情報の取得
    '   入力:   (In)  itemID            計測アイテムID
    '   戻値:   ClsMeasureItem 計測アイテム情報
    '****************************************************************
    Public Function GetMesureItem(ByVal itemID As String) As ClsMeasureItem

        Dim measureItem As ClsMeasureItem = Nothing

        ' パラメータがNothingでないか、Hashtableの中にある場合のみキーを実行
        If Not (itemID Is Nothing) AndAlso mMeasureItems.ContainsKey(itemID) Then
            ' Same exact-key lookup as GetMultiplierItem; an unknown or Nothing ID yields Nothing.
            measureItem = CType(mMeasureItems.Item(itemID), ClsMeasureItem)
        End If

        Return measureItem

    End Function

    '****************************************************************
    '   機能:   計測アイテム情報の設定
    '   入力:   (In)  item      計測アイテム情報
    '   戻値:   なし
    '****************************************************************
    Public Sub AddMeasureItem(ByVal item As ClsMeasureItem)

        ' Same overwrite-or-add rule as AddMultiplierItem; a Nothing item is ignored.
        If Not (item Is Nothing) Then

            ' Hashtableの中に引数のキーと同じものがある場合上書きする
            If mMeasureItems.ContainsKey(item.ItemID) Then

                mMeasureItems.Item(item.ItemID) = item

            Else

                ' Hashtableの中に引数のキーがない場合、項目追加

                mMeasureItems.Add(item.ItemID, item)

            End If
        End If
    End Sub

    '----End of Class
End Class
