''' <summary>
''' 端末クラス
''' </summary>
''' <remarks></remarks>
Public Class ClsTerminal

#Region "出力データ定数"
    ''' <summary>
    ''' Empty-string defaults, so unset fields read as "" rather than Nothing.
    ''' </summary>
    Private Const C_TERMINALID_DEF As String = ""                   'デフォルト値：端末ID
    Private Const C_NAME_DEF As String = ""                         'デフォルト値：端末名
    Private Const C_SLAVE_ADDRESS_DEF As String = ""                'デフォルト値：スレーブアドレス
    Private Const C_MODEL_CODE_DEF As String = ""                   'デフォルト値：機種型番
#End Region

    Private mTerminalID As String                                   '端末ID
    Private mName As String                                         '端末名
    Private mSlaveAddress As String                                 'スレーブアドレス
    Private mModelCode As String                                    '機種型番
    ''' <summary>
    ''' Keyed by PointID. A point added with an existing ID replaces the earlier one.
    ''' </summary>
    Private mPoints As Dictionary(Of String, ClsPoint)              'ポイントコレクション(キー:ポイントID.値:ClsPoint)

    '機能     : 初期化
    '引数     : なし
    '戻り値   : なし
    '機能説明 : メンバ変数の初期化を行う
    '備考     : 
    Public Sub New()
        mTerminalID = C_TERMINALID_DEF
        mName = C_NAME_DEF
        mSlaveAddress = C_SLAVE_ADDRESS_DEF
        mModelCode = C_MODEL_CODE_DEF
        mPoints = New Dictionary(Of String, ClsPoint)
    End Sub

    '機能     : ポイントを追加する
    '引数     : point - [I/ ]ポイント
    '戻り値   : なし
    '機能説明 :
    '備考     : 
    Public Sub addPoint(ByVal point As ClsPoint)

        ' A null point is ignored.
        If point Is Nothing Then Exit Sub

        'ポイントの追加
        If mPoints.ContainsKey(point.PointID) Then
            ' Replacing keeps one point per ID, and the last one read wins.
            mPoints.Item(point.PointID) = point
        Else
            mPoints.Add(point.PointID, point)
        End If

    End Sub
    '機能     : ポイントを削除する
    '引数     : strPointId - [I/ ]ポイントID
    '戻り値   : 削除した場合True
    '機能説明 :
    '備考     : 
    Public Function removePoint(ByVal strPointId As String) As Boolean

        ' Returns False when the ID is absent. A null ID throws, because Dictionary.ContainsKey
        ' does on a null key.
        If mPoints.ContainsKey(strPointId) Then
            mPoints.Remove(strPointId)
            Return True
        End If
        Return False
    End Function

    '機能     : ポイントを取得
    '引数     : strPointId - [I/ ]ポイントID
    '戻り値   : ポイント
    '機能説明 :
    '備考     : 
    Public Function getPoint(ByVal strPointId As String) As ClsPoint

        ' Returns Nothing for an unknown ID instead of raising.
        If mPoints.ContainsKey(strPointId) Then
            getPoint = CType(mPoints.Item(strPointId), ClsPoint)
            Exit Function
        End If
        getPoint = Nothing
    End Function

#Region "プロパティ"
    ''' <summary>
    ''' 端末ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TerminalID() As String
        Get
            Return mTerminalID
        End Get
        Set(ByVal value As String)
            ' ClsConfigInfoData keys its terminal dictionary by this value when the terminal is
            ' added. Changing it afterwards does not rekey.
            mTerminalID = value
        End Set
    End Property

    ''' <summary>
    ''' 端末名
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
    ''' スレーブアドレス
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SlaveAddress() As String
        Get
            Return mSlaveAddress
        End Get
        Set(ByVal value As String)
            mSlaveAddress = value
        End Set
    End Property

    ''' <summary>
    ''' 機種型番
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ModelCode() As String
        Get
            Return mModelCode
        End Get
        Set(ByVal value As String)
            mModelCode = value
        End Set
    End Property

    ''' <summary>
    ''' ポイントコレクション
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Points() As Dictionary(Of String, ClsPoint)
        Get
            Return mPoints
        End Get
        Set(ByVal value As Dictionary(Of String, ClsPoint))
            ' Replaces the whole collection. addPoint, removePoint and getPoint use it without a
            ' null check, so it must not be set to Nothing.
            mPoints = value
        End Set
    End Property

#End Region

End Class
