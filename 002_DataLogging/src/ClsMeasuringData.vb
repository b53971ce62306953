''' <summary>
''' All values are kept as strings. ClsMeasuringResult.WriteFile parses MeasureType, NumDecimalPlace
''' and Value, and leaves the cell empty if any of them fails.
''' </summary>
Public Class ClsMeasuringData
    ''' <summary>
    ''' Bounds used only by the NumDecimalPlace setter; every other property stores whatever text it
    ''' is given.
    ''' </summary>
    Private Const C_NUM_DECIMAL_PLACE_MIN As Integer = 0
    Private Const C_NUM_DECIMAL_PLACE_MAX As Integer = 14

#Region "メンバ変数"
    ''' <summary>
    ''' Each field starts as an empty string, so a property that is never set reads back as ""
    ''' rather than Nothing.
    ''' </summary>
    Private mPointID As String = ""
    Private mName As String = ""
    ''' <summary>
    ''' "0" rounds the value on write and other types truncate. "1" also puts MaximumCountValue into
    ''' the count header row.
    ''' </summary>
    Private mMeasureType As String = ""
    Private mUnit As String = ""
    Private mMultiplier As String = ""
    ''' <summary>
    ''' Holds either integer text already normalised into 0..14 or the unparsed text exactly as it
    ''' was assigned.
    ''' </summary>
    Private mNumDecimalPlace As String = ""
    Private mMaximumCountValue As String = ""
    Private mValue As String = ""
    Private mOverflowCheck As String = ""
    Private mAcquisitionDate As String = ""
    Private mComResult As String = ""
    Private mRegAddr As String = ""
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' Apart from NumDecimalPlace, the setters assign without validation, so Nothing, padded or
    ''' non-numeric text is kept as given.
    ''' </summary>
    Public Property PointID() As String
        Get
            Return Me.mPointID
        End Get
        Set(ByVal value As String)
            Me.mPointID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.mName
        End Get
        Set(ByVal value As String)
            Me.mName = value
        End Set
    End Property

    Public Property MeasureType() As String
        Get
            Return Me.mMeasureType
        End Get
        Set(ByVal value As String)
            Me.mMeasureType = value
        End Set
    End Property

    Public Property Unit() As String
        Get
            Return Me.mUnit
        End Get
        Set(ByVal value As String)
            Me.mUnit = value
        End Set
    End Property

    Public Property Multiplier() As String
        Get
            Return Me.mMultiplier
        End Get
        Set(ByVal value As String)
            Me.mMultiplier = value
        End Set
    End Property

    ''' <summary>
    ''' Reading this property back can differ from what was assigned: setting "07" returns "7", and
    ''' setting "99" returns "14".
    ''' </summary>
    Public Property NumDecimalPlace() As String
        Get
            Return Me.mNumDecimalPlace
        End Get
        Set(ByVal value As String)
            Dim intValue As Integer
            ' Integers are clamped to 0..14 and normalised: "20" becomes "14", "-3" becomes "0"
            ' and " 5" becomes "5". Non-numeric text is stored unchanged and leaves the value cell
            ' empty on write.
            If Integer.TryParse(value, intValue) Then
                ' The boundary values 0 and 14 pass both checks and reach the Else branch, where
                ' intValue.ToString stores them as "0" and "14".
                If C_NUM_DECIMAL_PLACE_MIN > intValue Then
                    Me.mNumDecimalPlace = C_NUM_DECIMAL_PLACE_MIN.ToString
                ElseIf C_NUM_DECIMAL_PLACE_MAX < intValue Then
                    Me.mNumDecimalPlace = C_NUM_DECIMAL_PLACE_MAX.ToString
                Else
                    Me.mNumDecimalPlace = intValue.ToString
                End If
            Else
                Me.mNumDecimalPlace = value
            End If
        End Set
    End Property

    Public Property MaximumCountValue() As String
        Get
            Return Me.mMaximumCountValue
        End Get
        Set(ByVal value As String)
            Me.mMaximumCountValue = value
        End Set
    End Property

    ''' <summary>
    ''' The reading is kept as text here, and nothing in this class converts it or checks it against
    ''' NumDecimalPlace or Multiplier.
    ''' </summary>
    Public Property Value() As String
        Get
            Return Me.mValue
        End Get
        Set(ByVal value As String)
            Me.mValue = value
        End Set
    End Property

    Public Property OverflowCheck() As String
        Get
            Return Me.mOverflowCheck
        End Get
        Set(ByVal value As String)
            Me.mOverflowCheck = value
        End Set
    End Property

    Public Property AcquisitionDate() As String
        Get
            Return Me.mAcquisitionDate
        End Get
        Set(ByVal value As String)
            Me.mAcquisitionDate = value
        End Set
    End Property

    Public Property ComResult() As String
        Get
            Return Me.mComResult
        End Get
        Set(ByVal value As String)
            Me.mComResult = value
        End Set
    End Property

    ''' <summary>
    ''' The register address is stored verbatim, with no format check.
    ''' </summary>
    Public Property RegAddr() As String
        Get
            Return Me.mRegAddr
        End Get
        Set(ByVal value As String)
            Me.mRegAddr = value
        End Set
    End Property
#End Region

End Class
