''' <summary>
''' 乗数項目クラス
''' </summary>
''' <remarks></remarks>
Public Class ClsMultiplierItem

#Region "プロパティ"
    Private mItemID As String                                           '項目ID 
    Private mRegisterAddress As String                                  'Registerアドレス

    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <param name="strItemID">[I/ ]:項目ID</param>
    ''' <param name="strRegisterAddress">[I/ ]:Registerアドレス</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strItemID As String, ByVal strRegisterAddress As String)
        ' Values are stored without checks. LoadData only constructs items whose ID and address
        ' are both non-empty.
        mItemID = strItemID
        mRegisterAddress = strRegisterAddress
    End Sub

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
            ' ClsModel keys its multiplier table by this ID when the item is added. Changing it
            ' later does not rekey the table.
            mItemID = value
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

#End Region

End Class
