' Collects readings for one entry of the global garCurrentValue list. Each dataIncrement call
' records one time string and splits the numeric array by index: even positions go to firstValue
' and odd positions to secondValue. The two array properties rebuild their lists on every read
' from firstValue followed by secondValue, so both return the same numbers. reset empties every
' list, and the constructor calls it once. Option Strict On forces the explicit CDbl conversions
' seen below.
Option Strict ON
Public Class ClsMeasuringData

    '' Measuring-data
    ''   Time, Value, InstantValue, DemandValue
    Dim firstValue As ArrayList
    Dim secondValue As ArrayList

    ''' <summary>
    ''' Receives exactly one time string per dataIncrement call.
    ''' </summary>
    Dim mReadingTime As New ArrayList

    ' No longer use.
    Dim arrInstantValue As New ArrayList
    ' No longer use.
    Dim arrDemandValue As New ArrayList

    Dim updateCount As Integer = 9

    Public Property ReadingTime() As ArrayList
        Get
            Return Me.mReadingTime
        End Get
        Set(ByVal value As ArrayList)
            ' Replaces the list reference, so a later reset clears the caller's list.
            Me.mReadingTime = value
        End Set
    End Property
    ''
    ' No longer use.
    '
    Public ReadOnly Property arrInstantValues() As ArrayList
        Get
            ' The list is cleared and refilled on each read, so any value added by dataIncrement
            ' is replaced by the combined contents of the two lists.
            Me.arrInstantValue.Clear()
            For Each vData In firstValue
                Me.arrInstantValue.Add(CDbl(vData))
            Next
            For Each vData In secondValue
                Me.arrInstantValue.Add(CDbl(vData))
            Next
            Return Me.arrInstantValue
        End Get
    End Property
    ''
    ' No longer use.
    '
    Public ReadOnly Property arrDemandValues() As ArrayList
        Get
            Me.arrDemandValue.Clear()
            For Each vData In firstValue
                Me.arrDemandValue.Add(CDbl(vData))
            Next
            For Each vData In secondValue
                Me.arrDemandValue.Add(CDbl(vData))
            Next
            Return Me.arrDemandValue
        End Get
    End Property
    ''
    ' No longer use.
    '
    Public Sub New()
        ' The lists must exist before reset, because reset calls Clear on each one.
        Me.firstValue = New ArrayList
        Me.secondValue = New ArrayList
        Me.arrDemandValue = New ArrayList
        Me.arrInstantValue = New ArrayList
        Call Me.reset()
    End Sub
    ''
    ' No longer use.
    '
    Public ReadOnly Property getLatestTime() As Object
        Get
            Dim mLatest As Object = Nothing
            ' The value is taken from the number lists, not from mReadingTime: the last of
            ' firstValue once it holds 4 or more items, otherwise the last of secondValue.
            If Me.firstValue.Count >= 4 Then
                mLatest = Me.firstValue.Item(Me.firstValue.Count - 1)
            ElseIf 1 <= Me.secondValue.Count Then
                mLatest = Me.secondValue.Item(Me.secondValue.Count - 1)
            End If
            ' Nothing or an empty text form is replaced by a new Object, so callers never receive
            ' Nothing.
            If mLatest Is Nothing Then
                mLatest = New Object
            ElseIf mLatest.ToString.Length = 0 Then
                mLatest = New Object
            End If
            Return mLatest

        End Get
    End Property
    ''
    ' No longer use.
    '
    Public Sub dataIncrement(ByVal isInstantValueData As Boolean, ByVal readingData() As Double, ByVal readingTime As String)

        ' readingData with fewer than eight elements contributes only its first two values.
        Dim data() As Double = readingData
        Dim tempReadingData() As Double

        Call countAndSet()

        If isInstantValueData = True Then
        End If

        mReadingTime.Add(readingTime)

        ' For {10,11,12,13,14,15,16,17} firstValue gets 10,12,14,16; an array shorter than 8 gives
        ' only element 0.
        tempReadingData = If(data.Length >= 8, New Double() {data(0), data(2), data(4), data(6)}, New Double() {data(0)})

        Me.firstValue.AddRange(tempReadingData)

        Call countAndSet()

        ' The same input gives secondValue 11,13,15,17; an array with fewer than 2 elements throws
        ' IndexOutOfRangeException here.
        tempReadingData = If(data.Length >= 8, New Double() {data(1), data(3), data(5), data(7)}, New Double() {data(1)})
        Me.secondValue.AddRange(tempReadingData)

        Call countAndSet()

        ' Set values to old-style array.
        Me.arrInstantValue.Add(CDbl(readingData(0)))
        Me.arrDemandValue.Add(CDbl(readingData(1)))

    End Sub
    ''
    ' Count up "Count" of The point.
    '
    Private Sub countAndSet()
        Dim aIdx As Integer
        aIdx = firstValue.Capacity + secondValue.Capacity
    End Sub

    Public Sub reset()

        ' All five lists are emptied together, so counts stay aligned between times and values.
        Call Me.firstValue.Clear()
        Call Me.secondValue.Clear()
        Call Me.mReadingTime.Clear()
        Call Me.arrInstantValue.Clear()
        Call Me.arrDemandValue.Clear()

    End Sub

End Class
