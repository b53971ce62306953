''' <summary>
''' Builds a table of ClsModel objects keyed by model code, filled at construction from the global
''' gClsModelInfo. For each model, LoadData reads the product and model names, then the multiplier
''' IDs with their register addresses, then the measure item IDs with their attribute lists, and
''' stores the finished model through AddModel. Multipliers come first because each measure item
''' copies its multiplier's register address from the model being built. Afterwards GetModel and
''' Models give access to the result.
''' </summary>
Public Class ClsModelInfoData

    '----------------------------------------------------------------
    '   定数
    '----------------------------------------------------------------

    ' ArrayList(プロダクト名とモデル名)のインデックス定義
    Private Const C_PRODUCTNAME_INDEX As Integer = 0                        ' プロダクト名
    Private Const C_MODELNAME_INDEX As Integer = 1                          ' モデル名

    ' ArrayList(計測アイテム)のインデックス定義
    Private Enum E_MEASURE_ITEM_INDEX
        ''' <summary>
        ''' Positions of the fields in the list returned by GetMeasureItem. The multiplier register
        ''' address has no slot here because it comes from the multiplier table.
        ''' </summary>
        E_ROW_NAME = 0                                                      ' 名前
        E_ROW_REGISTER_ADDRESS = 1                                          ' レジスタアドレス
        E_ROW_REGISTER_LENGTH = 2                                           ' レジスタ長
        E_ROW_MEASURE_TYPE = 3                                              ' 計測種別
        E_ROW_UNIT = 4                                                      ' 単位
        E_ROW_MULTIPLIER_ID = 5                                             ' 倍率ID
        E_ROW_MAXIMUM_COUNT_VALUE = 6                                       ' カウントの最大値
        E_ROW_ORVERFLOW_CHECK = 7                                           ' オーバーフローチェック
        ''' <summary>
        ''' The field count: a returned list with fewer than 8 entries leaves the item's attributes
        ''' at their empty defaults, but the item is still added.
        ''' </summary>
        E_ROW_MAXCOUNT = 8                                                  ' 要素数
    End Enum

    Public Const C_OPTIONAL_MULTIPLIER As String = "0"                     ' 倍率のデフォルト値

    '----------------------------------------------------------------
    '   メンバー変数
    '----------------------------------------------------------------

    Private mModels As Hashtable

    '****************************************************************
    '   機能:   コンストラクタ
    '   引数:   (In)  strFolderpath     ...  対象となるフォルダのパス
    '   戻値:   なし
    '****************************************************************
    Public Sub New(ByVal strFolderpath As String)
        mModels = New Hashtable
        mModels.Clear()

        ' Loading runs inside the constructor, so gClsModelInfo must already hold its model data
        ' when this object is created.
        Call LoadData( strFolderpath )
    End Sub

    '****************************************************************
    '   機能:   モデル情報データ読込み
    '   入力:   (In)  strFolder     読込み対象フォルダ
    '   戻値:   なし
    '****************************************************************
    Private Sub LoadData(ByVal strFolderpath As String)

        Dim objModelInfo As ClsModelInfo = gClsModelInfo        ' モデル情報
        Dim arMeasureItem As ArrayList                          ' 使用するアイテムのリスト
        Dim objModel As ClsModel                                ' Hashtableで使用する、キーとmeasureitemの情報を含むクラス
        Dim arProductAndModel As ArrayList                      ' プロダクト名とモデル名の格納してある配列
        Dim arMultiplierItemIdList As ArrayList                 ' 倍率のアイテムIDのリスト
        Dim arReturnMeasureItem As ArrayList                    ' 計測アイテムの配列

        Dim arModel As String()                                 ' 配列からとり出すモデルコードの値
        Dim strModelCode As String                              ' プロダクト名のキー
        Dim strMultiplierItemId As String                       ' 倍率のアイテムID
        Dim strMultiplierRegisterAddress As String              ' 倍率のレジスタアドレス
        Dim objMultiplierItem As ClsMultiplierItem              ' 倍率のデータを格納するクラス
        Dim strItemID As String                                 ' 計測アイテムID
        Dim objMeasureItem As ClsMeasureItem                    ' arMeasureItemの情報をまとめて格納するクラス
        Dim clsMultiplier As ClsMultiplierItem                  ' 乗数のアイテムをあらかじめ取得するときに使用する
        ' Each entry from GetModels is a string array whose element 0 is taken as the model code,
        ' and each entry produces one ClsModel.
        For Each arModel In objModelInfo.GetModels()

            ' モデルコードをキーにする
            strModelCode = CStr(arModel(0))

            objModel = New ClsModel(strModelCode)

            ' プロダクト名とモデル名を取得
            arProductAndModel = objModelInfo.GetProductAndModels(strModelCode)
            ' Assumes the returned list has the product name at index 0 and the model name at
            ' index 1. A shorter list raises an exception that is not caught in this method.
            objModel.ProductName = arProductAndModel(C_PRODUCTNAME_INDEX).ToString
            objModel.ModelName = arProductAndModel(C_MODELNAME_INDEX).ToString

            ' 倍率のアイテムIDリストを取得
            arMultiplierItemIdList = objModelInfo.GetMultiplierItemIdList(strModelCode)

            ' 該当するモデルに登録されている倍率をすべて取得する
            For Each strMultiplierItemId In arMultiplierItemIdList

                ' 倍率のチェック
                If (strMultiplierItemId Is Nothing OrElse 0 >= strMultiplierItemId.Length) Then

                    ' Nothing or empty multiplier IDs are skipped.
                    Continue For

                End If

                ' This call on gClsModelInfo returns only the register address string, unlike
                ' ClsModel.GetMultiplierItem, which returns a ClsMultiplierItem.
                strMultiplierRegisterAddress = objModelInfo.GetMultiplierItem(strModelCode, strMultiplierItemId)

                ' チェック
                If (strMultiplierRegisterAddress Is Nothing OrElse 0 >= strMultiplierRegisterAddress.Length) Then

                    ' A multiplier without an address is not stored, so any measure item that
                    ' refers to it keeps an empty MultiplierRegisterAddress.
                    Continue For

                End If

                ' 格納するデータを作成
                objMultiplierItem = New ClsMultiplierItem(strMultiplierItemId, strMultiplierRegisterAddress)

                ' データの追加
                objModel.AddMultiplierItem(objMultiplierItem)

            Next

            ' 計測アイテムIDリストを取得
            arMeasureItem = objModelInfo.GetMeasureItemIdList(strModelCode)

            ' 計測アイテムID毎にキーとラインの情報をもったハッシュテーブルタイプ作成
            For Each strItemID In arMeasureItem

                ' Validationチェック
                If (0 >= strItemID.Length) Then

                    ' 処理無し

                    Continue For
                End If

                ' 作成するデータ用のクラスのインスタンスを作成
                objMeasureItem = New ClsMeasureItem

                ' アイテムIDを保存
                objMeasureItem.ItemID = strItemID

                ' 計測アイテムの情報を取得
                arReturnMeasureItem = objModelInfo.GetMeasureItem(strModelCode, strItemID)

                ' 値がとれているかどうかの確認
                If (arReturnMeasureItem.Count >= E_MEASURE_ITEM_INDEX.E_ROW_MAXCOUNT) Then

                    ' ClsMeasureItemにmeasureItemData格納
                    objMeasureItem.Name = arReturnMeasureItem(E_MEASURE_ITEM_INDEX.E_ROW_NAME).ToString
                    ' Reached only when the list has at least 8 fields. With 7 or fewer, the item
                    ' is stored below with only ItemID set.
                    objMeasureItem.RegisterAddress = arReturnMeasureItem(E_MEASURE_ITEM_INDEX.E_ROW_REGISTER_ADDRESS).ToString
                    objMeasureItem.RegisterLength = arReturnMeasureItem(E_MEASURE_ITEM_INDEX.E_ROW_REGISTER_LENGTH).ToString
                    objMeasureItem.MeasureType = arReturnMeasureItem(E_MEASURE_ITEM_INDEX.E_ROW_MEASURE_TYPE).ToString
                    objMeasureItem.Unit = arReturnMeasureItem(E_MEASURE_ITEM_INDEX.E_ROW_UNIT).ToString
                    objMeasureItem.MultiplierID = arReturnMeasureItem(E_MEASURE_ITEM_INDEX.E_ROW_MULTIPLIER_ID).ToString

                    ' Looks up the multiplier ID among the multipliers already added to this
                    ' model. For example, MultiplierID "M1" with a stored address "100" sets the
                    ' measure item's address to "100". An ID that was skipped above, or never
                    ' listed, yields Nothing and leaves the address empty.
                    clsMultiplier = objModel.GetMultiplierItem(objMeasureItem.MultiplierID)
                    If (clsMultiplier IsNot Nothing) Then
                        objMeasureItem.MultiplierRegisterAddress = clsMultiplier.RegisterAddress
                    End If

                    objMeasureItem.MaximumCountValue = arReturnMeasureItem(E_MEASURE_ITEM_INDEX.E_ROW_MAXIMUM_COUNT_VALUE).ToString
                    objMeasureItem.OverflowCheck = arReturnMeasureItem(E_MEASURE_ITEM_INDEX.E_ROW_ORVERFLOW_CHECK).ToString

                End If

                ' Hashtableに追加(有無で初めてのデータか上書きか)
                objModel.AddMeasureItem(objMeasureItem)

            Next
            ' The model is added only after all its items are attached. A later entry with the
            ' same model code replaces it.
            AddModel(objModel)


        Next
    End Sub

    '****************************************************************
    '   機能:   モデル情報の取得
    '   入力:   (In)  strModelCode      モデルコード
    '   戻値:   ClsModel モデル情報
    '****************************************************************
    Public Function GetModel(strModelCode As String) As ClsModel
        Dim objModel As ClsModel = Nothing

        ' A Nothing or unknown code returns Nothing rather than throwing.
        If (strModelCode IsNot Nothing) Then
            If (Models.ContainsKey(strModelCode)) Then
                objModel = CType(Models(strModelCode), ClsModel)
            End If
        End If

        Return objModel
    End Function

    '****************************************************************
    '   機能:   モデル情報の設定
    '   入力:   (In)  model     モデル情報
    '   戻値:   なし
    '****************************************************************
    Public Sub AddModel(model As ClsModel)
        If (model IsNot Nothing) Then
            ' Same overwrite-or-add rule as ClsModel. A model whose ModelCode is Nothing would
            ' raise ArgumentNullException from the Hashtable.
            If (mModels.ContainsKey(model.ModelCode)) Then
                mModels(model.ModelCode) = model
            Else
                mModels.Add(model.ModelCode, model)
            End If
        End If
    End Sub

    Public ReadOnly Property Models As Hashtable
        Get
            ' Returns the live Hashtable, not a copy.
            Return mModels
        End Get
    End Property

    '----End of Class
End Class
