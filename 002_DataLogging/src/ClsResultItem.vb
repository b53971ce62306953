''' <summary>
''' Holds one point's outcome for ClsLastResult: a failure flag and four text fields, starting as
''' False and empty strings. ClsLastResult.AddResultItem keys each item by PointID parsed as an
''' integer and skips any that fail to parse. WriteLastResultFile writes each item as a line of flag
''' (1 or 0), PointName, TermName and Result, so a comma inside a text field adds fields when
''' ReadLastResultFile splits the line.
''' </summary>
Public Class ClsResultItem

#Region "メンバ変数"
    Private mbFailedState As Boolean = False
    Private mstrPointID As String = ""
    Private mstrPointName As String = ""
    Private mstrTermName As String = ""
    Private mstrResult As String = ""

    Public Property FailedState() As Boolean
        Get
            Return mbFailedState
        End Get
        Set(ByVal value As Boolean)
            mbFailedState = value
        End Set
    End Property

    Public Property PointID() As String
        Get
            Return mstrPointID
        End Get
        Set(ByVal value As String)
            mstrPointID = value
        End Set
    End Property

    Public Property PointName() As String
        Get
            Return mstrPointName
        End Get
        Set(ByVal value As String)
            mstrPointName = value
        End Set
    End Property

    Public Property TermName() As String
        Get
            Return mstrTermName
        End Get
        Set(ByVal value As String)
            mstrTermName = value
        End Set
    End Property

    Public Property Result() As String
        Get
            Return mstrResult
        End Get
        Set(ByVal value As String)
            mstrResult = value
        End Set
    End Property
#End Region

    Public Sub New()
    End Sub

End Class
