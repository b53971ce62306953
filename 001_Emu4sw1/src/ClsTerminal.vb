''' <summary>
''' Describes one terminal: its ID, name, slave address, model code and a dictionary of ClsPoint
''' objects keyed by PointID. Points are managed through addPoint, removePoint and getPoint. These
''' replace, delete or look up a point by ID, and report an unknown ID as False or Nothing instead
''' of throwing. The Points property exposes the dictionary itself and can replace it.
''' </summary>
Public Class ClsTerminal

    '----------------------------------------------------------------
    '   定数
    '----------------------------------------------------------------

    Private Const C_TERMINALID_DEF As String = ""                           ' 端末ID
    Private Const C_NAME_DEF As String = ""                                 ' 名前
    Private Const C_SLAVE_ADDRESS_DEF As String = ""                        ' スレーブアドレス
    Private Const C_MODEL_CODE_DEF As String = ""                           ' モデルコード

    '----------------------------------------------------------------
    '   メンバー変数
    '----------------------------------------------------------------

    Private mTerminalID As String                               ' 端末ID
    Private mName As String                                     ' 名前
    Private mSlaveAddress As String                             ' スレーブアドレス
    ''' <summary>
    ''' Holds a model code as text; nothing in this class checks it against loaded models.
    ''' </summary>
    Private mModelCode As String                                ' モデルコード
    Private mPoints As Dictionary(Of String, ClsPoint)          ' 計測ポイント

    '****************************************************************
    '   機能:   コンストラクタ
    '   引数:   なし
    '   戻値:   なし
    '****************************************************************
    Public Sub New()
        mTerminalID = C_TERMINALID_DEF
        mName = C_NAME_DEF
        mSlaveAddress = C_SLAVE_ADDRESS_DEF
        mModelCode = C_MODEL_CODE_DEF
        ' The dictionary starts empty, so points can be added right after construction.
        mPoints = New Dictionary(Of String, ClsPoint)
    End Sub

    '****************************************************************
    '   機能:   計測ポイントの設定
    '   入力:   (In)  point     計測ポイント
    '   戻値:   なし
    '****************************************************************
    Public Sub addPoint(ByVal point As ClsPoint)
        If (point IsNot Nothing) Then
            ' A Nothing point is ignored. A point whose PointID is Nothing would raise
            ' ArgumentNullException from the Dictionary.
            If (mPoints.ContainsKey(point.PointID)) Then
                ' Adding a second point with PointID "P1" replaces the first, so each ID holds at
                ' most one point.
                mPoints(point.PointID) = point
            Else
                mPoints.Add(point.PointID, point)
            End If
        End If
    End Sub

    '****************************************************************
    '   機能:   計測ポイントの削除
    '   入力:   (In)  strPointId    ポイントID
    '   戻値:   Boolean 削除できた場合True
    '****************************************************************
    Public Function removePoint(ByVal strPointId As String) As Boolean
        ' Returns False for an unknown ID. A Nothing ID raises ArgumentNullException from
        ' ContainsKey.
        If (mPoints.ContainsKey(strPointId)) Then
            mPoints.Remove(strPointId)
            Return True
        End If
        Return False
    End Function

    '****************************************************************
    '   機能:   計測ポイントの取得
    '   入力:   (In)  strPointId    ポイントID
    '   戻値:   ClsPoint 計測ポイント
    '****************************************************************
    Public Function getPoint(ByVal strPointId As String) As ClsPoint
        ' An unknown ID returns Nothing instead of raising KeyNotFoundException.
        If (mPoints.ContainsKey(strPointId)) Then
            Return mPoints(strPointId)
        End If
        Return Nothing
    End Function

    Public Property TerminalID As String
        Get
            Return mTerminalID
        End Get
        Set(value As String)
            mTerminalID = value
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

    Public Property SlaveAddress As String
        Get
            Return mSlaveAddress
        End Get
        Set(value As String)
            mSlaveAddress = value
        End Set
    End Property

    Public Property ModelCode As String
        Get
            Return mModelCode
        End Get
        Set(value As String)
            mModelCode = value
        End Set
    End Property

    Public Property Points As Dictionary(Of String, ClsPoint)
        Get
            Return mPoints
        End Get
        Set(value As Dictionary(Of String, ClsPoint))
            ' Assigning a dictionary replaces all points at once. addPoint, removePoint and
            ' getPoint then work on that object, so it must not be Nothing.
            mPoints = value
        End Set
    End Property

    '----End of Class
End Class
