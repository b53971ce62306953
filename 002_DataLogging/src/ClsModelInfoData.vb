''' <summary>
''' モデル情報データクラス
''' </summary>
''' <remarks></remarks>
Public Class ClsModelInfoData
    '*********************************************************************************
    'クラス名 : ClsModelInfoData
    '機能     :
    '引数     : なし
    '戻り値   : なし
    '機能説明 :
    '備考     : 
    '*********************************************************************************
    Private Const C_PRODUCTNAME_INDEX As Integer = 0 'インデックス：商品名
    ''' <summary>
    ''' Positions in the list from GetProductAndModels: the product name is at 0 and the model name
    ''' at 1. LoadData reads both without checking the list length, so that list needs at least two
    ''' entries.
    ''' </summary>
    Private Const C_MODELNAME_INDEX As Integer = 1 'インデックス：型番・入力値
    Public Const C_OPTIONAL_MULTIPLIER As String = "0" '乗数の値

#Region "項目インデックス"
    ''' <summary>
    ''' Positions in the list from GetMeasureItem, from the name at 0 to the maximum count value at
    ''' 6. Unlike the point layout in ClsConfigInfoData, this list carries a multiplier item ID and
    ''' no decimal places.
    ''' </summary>
    Private Enum E_MEASURE_ITEM_INDEX
        E_ROW_NAME = 0              '項目名
        E_ROW_REGISTER_ADDRESS      'レジスタアドレス
        E_ROW_REGISTER_LENGTH       'レジスタ長
        E_ROW_MEASURE_TYPE          '測定タイプ
        E_ROW_UNIT                  '単位
        E_ROW_MULTIPLIER_ID         '乗数項目ID
        E_ROW_MAXIMUM_COUNT_VALUE   '最大カウント値
        ''' <summary>
        ''' E_ROW_MAXCOUNT (7) is the minimum list length for the fields to be read.
        ''' </summary>
        E_ROW_MAXCOUNT              '項目数
    End Enum

#End Region

    ''' <summary>
    ''' Keyed by the model code, taken from the first element of each array that GetModels returns.
    ''' </summary>
    Private mModels As Hashtable 'モデル（Key:型番 Value:ClsModel）

    '**************************************************************************
    '初期化
    Public Sub New(ByVal strFolderpath As String)
        'システムモジュールのクラスインスタンス設定
        gClsModelInfo = New ClsModelInfo

        'メンバの初期化
        mModels = New Hashtable
        mModels.Clear()

        '情報をロード
        LoadData(strFolderpath)

    End Sub

    '*********************************************************************************
    'clsModelsからデータのロード
    '
    '引数     : strFolderpath - フォルダパス
    '戻り値   : なし
    '機能説明 :
    '備考     : 
    '*********************************************************************************
    Private Sub LoadData(ByVal strFolderpath As String)
        ' Uses the shared gClsModelInfo that the constructor has just created.
        Dim data As ClsModelInfo = gClsModelInfo '読み込み中のデータ

        'ファイル読み取り
        If Not data.ReadFileData(strFolderpath) Then Exit Sub

        '読み取り成功

        '読み込み中のファイルから情報を読み込み

        Dim model As ClsModel '[/ ]:モデルオブジェクト
        Dim lModelAndProduct As ArrayList '[/ ]:型番・商品名
        Dim lMultiplerItemIdList As ArrayList '[I/ ]:乗数項目IDリスト
        Dim itemName As String '[I/ ]:項目名

        'モデル情報
        For Each strModels() As String In data.GetModels()
            ' This first element serves as the model code and as the key for every following
            ' reader query about this model.
            itemName = strModels(0) '項目名を取得
            model = New ClsModel(itemName)

            '型番・商品名
            lModelAndProduct = data.GetProductAndModels(itemName)
            model.ProductName = lModelAndProduct(C_PRODUCTNAME_INDEX).ToString
            model.ModelName = lModelAndProduct(C_MODELNAME_INDEX).ToString

            '乗数情報
            lMultiplerItemIdList = data.GetMultiplierItemIdList(itemName)
            For Each itemId As String In lMultiplerItemIdList

                ' Nothing or empty multiplier IDs are skipped.
                If itemId Is Nothing OrElse itemId.Length <= 0 Then
                    Continue For
                End If

                Dim registerAdress As String = data.GetMultiplierItem(itemName, itemId)
                ' A multiplier with no register address is not stored, so measure items that name
                ' it keep an empty MultiplierRegisterAddress.
                If registerAdress Is Nothing OrElse registerAdress.Length <= 0 Then
                    Continue For
                End If

                Dim multiItem As New ClsMultiplierItem(itemId, registerAdress)
                model.AddMultiplierItem(multiItem)
            Next

            '項目情報
            Dim lItemList As ArrayList = data.GetMeasureItemIdList(itemName) '項目リスト取得
            ' Multipliers are loaded before measure items because each measure item looks up its
            ' multiplier in the model. Reversing the two loops would leave every
            ' MultiplierRegisterAddress empty.
            For Each itemID As String In lItemList

                ' Only empty IDs are skipped here; a Nothing ID would fail on Length, so the list
                ' must hold strings.
                If 0 = itemID.Length Then Continue For

                'データの追加
                Dim measureItem As New ClsMeasureItem
                measureItem.ItemID = itemID

                '項目情報
                Dim lMeasureItemData As ArrayList = data.GetMeasureItem(itemName, itemID)
                ' With fewer than seven entries the item is still added, holding only its ItemID.
                If E_MEASURE_ITEM_INDEX.E_ROW_MAXCOUNT <= lMeasureItemData.Count Then
                    '項目名
                    measureItem.Name = lMeasureItemData(CInt(E_MEASURE_ITEM_INDEX.E_ROW_NAME)).ToString

                    'レジスタアドレス
                    measureItem.RegisterAddress = lMeasureItemData(CInt(E_MEASURE_ITEM_INDEX.E_ROW_REGISTER_ADDRESS)).ToString

                    'レジスタ長
                    measureItem.RegisterLength = lMeasureItemData(CInt(E_MEASURE_ITEM_INDEX.E_ROW_REGISTER_LENGTH)).ToString

                    '測定タイプ
                    measureItem.MeasureType = lMeasureItemData(CInt(E_MEASURE_ITEM_INDEX.E_ROW_MEASURE_TYPE)).ToString

                    '単位
                    measureItem.Unit = lMeasureItemData(CInt(E_MEASURE_ITEM_INDEX.E_ROW_UNIT)).ToString

                    '乗数
                    measureItem.MultiplierID = lMeasureItemData(CInt(E_MEASURE_ITEM_INDEX.E_ROW_MULTIPLIER_ID)).ToString

                    '乗数項目のレジスタアドレスを取得
                    Dim multiItem As ClsMultiplierItem
                    ' GetMultiplierItem returns Nothing for an empty or unknown ID. For example,
                    ' an item naming "M9" when only "M1" was loaded leaves the address empty.
                    multiItem = model.GetMultiplierItem(measureItem.MultiplierID)
                    If Not multiItem Is Nothing Then
                        measureItem.MultiplierRegisterAddress = multiItem.RegisterAddress
                    End If

                    '最大カウント値
                    measureItem.MaximumCountValue = lMeasureItemData(CInt(E_MEASURE_ITEM_INDEX.E_ROW_MAXIMUM_COUNT_VALUE)).ToString
                End If

                '項目の追加
                model.AddMeasureItem(measureItem)
            Next

            '追加
            AddModel(model)
        Next
    End Sub

    ''' <summary>
    ''' 型番を取得
    ''' </summary>
    ''' <param name="strModelCode">[I/ ]:型番</param>
    ''' <returns>型番</returns>
    ''' <remarks></remarks>
    Public Function GetModel(ByVal strModelCode As String) As ClsModel
        Dim ret As ClsModel = Nothing
        ' A Nothing code returns Nothing instead of throwing, because it is checked before
        ' ContainsKey.
        If strModelCode IsNot Nothing AndAlso Me.Models.ContainsKey(strModelCode) = True Then
            ret = DirectCast(Me.Models(strModelCode), ClsModel)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' モデル追加
    ''' </summary>
    ''' <param name="model">[I/ ]:モデル</param>
    ''' <remarks></remarks>
    Public Sub AddModel(ByVal model As ClsModel)
        If model IsNot Nothing Then
            If mModels.ContainsKey(model.ModelCode) = True Then
                ' A repeated model code replaces the earlier model, so the one loaded last is
                ' kept.
                mModels(model.ModelCode) = model
            Else
                mModels.Add(model.ModelCode, model)
            End If
        End If
    End Sub

#Region "プロパティ"
    ''' <summary>
    ''' 機器
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Models() As Hashtable
        Get
            ' Returns the live table, so a caller that changes it changes this object's models.
            Return mModels
        End Get
    End Property

#End Region

End Class
