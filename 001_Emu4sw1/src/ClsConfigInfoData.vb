''' <summary>
''' Holds a per-object copy of the serial communication settings, the terminal and point limits and
''' every configured terminal with its points. The constructor fills the settings with built-in
''' defaults and then calls LoadData, which overwrites each of them from the global gClsConfigInfo,
''' so that object must already have read its file. LoadData walks the terminal ids that pass
''' ChkTermId, builds a ClsTerminal for each, and fills it with a ClsPoint per non-blank point id.
''' It then stores each terminal in a dictionary keyed by terminal id. Callers read the result
''' through getTerminal and getTerminals.
''' </summary>
Public Class ClsConfigInfoData

    '' Comm Setting(default).
    Private Const C_COMM_PORTNO_DEF As String = "1"
    Private Const C_COMM_BAUDRATE_DEF As String = "19200"
    Private Const C_COMM_STOPBIT_DEF As String = "1"
    Private Const C_COMM_PARITY_DEF As String = "2"
    Private Const C_COMM_SENDWAIT_DEF As String = "50"
    Private Const C_COMM_TIMEOUT_DEF As String = "1"
    Private Const C_COMM_RETRY_DEF As String = "1"
    '' Number of Maximum Terminals
    Private Const C_MAXTERMINALS_DEF As Integer = 31
    '' Number of Maximum Points.
    Private Const C_MAXPOINTS As Integer = 124

    Public Const C_MEASURETYPE_INSTANT_VALUE As Integer = 0     ' Instant value
    Public Const C_MEASURETYPE_ESTIMATE_VALUE As Integer = 1    ' Estimate value

    Private mCommPortNo As String
    Private mCommBaudrate As String
    Private mCommStopBit As String
    Private mCommParity As String
    Private mCommSendWait As String
    Private mCommTimeout As String
    Private mCommRetry As String

    '' Dictionary storing Terminal information. Key is Terminal-id.
    Private mTerminals As Dictionary(Of String, ClsTerminal)

    ''' <summary>
    ''' Starts at C_MAXTERMINALS_DEF (31), but LoadData replaces it with the configured value.
    ''' </summary>
    Private mMaxTerminls As Integer
    Private mMaxPoints As Integer

    Public ReadOnly Property CommPortNo() As String
        Get
            Return mCommPortNo
        End Get
    End Property
    Public ReadOnly Property CommBaudrate() As String
        Get
            Return mCommBaudrate
        End Get
    End Property
    Public ReadOnly Property CommStopBit() As String
        Get
            Return mCommStopBit
        End Get
    End Property
    Public ReadOnly Property CommParity() As String
        Get
            Return mCommParity
        End Get
    End Property
    Public ReadOnly Property CommSendWait() As String
        Get
            Return mCommSendWait
        End Get
    End Property
    Public ReadOnly Property CommTimeout() As String
        Get
            Return mCommTimeout
        End Get
    End Property
    Public ReadOnly Property CommRetry() As String
        Get
            Return mCommRetry
        End Get
    End Property
    Public ReadOnly Property MaxTerminls() As Integer
        Get
            Return mMaxTerminls
        End Get
    End Property
    Public ReadOnly Property MaxPoints() As Integer
        Get
            Return mMaxPoints
        End Get
    End Property

    ''
    ' Constructor
    '
    Public Sub New(ByVal strFilepath As String)
        ' The dictionary must exist before LoadData runs, because addTerminal writes into it.
        mTerminals = New Dictionary(Of String, ClsTerminal)
        mTerminals.Clear()

        ' Each default set here is unconditionally overwritten by LoadData below, so after
        ' construction the fields hold whatever gClsConfigInfo returns.
        Me.mCommPortNo = C_COMM_PORTNO_DEF
        mCommBaudrate = C_COMM_BAUDRATE_DEF
        Me.mCommStopBit = C_COMM_STOPBIT_DEF
        Me.mCommParity = C_COMM_PARITY_DEF
        mCommSendWait = C_COMM_SENDWAIT_DEF
        mCommTimeout = C_COMM_TIMEOUT_DEF
        Me.mCommRetry = C_COMM_RETRY_DEF
        Me.mMaxTerminls = C_MAXTERMINALS_DEF
        Me.mMaxPoints = C_MAXPOINTS

        ' LoadData takes its values from gClsConfigInfo, not from strFilepath.
        LoadData(strFilepath)

    End Sub

    ''
    ' Add Terminal-information
    '
    Private Sub addTerminal(ByVal term As ClsTerminal)
        ' A Nothing terminal is ignored without any error.
        If term Is Nothing Then
            ''' If instance has nothing, do nothing.
        Else
            ' Duplicate ids keep the last one: if two terminals with id "01" are added, the second
            ' replaces the first in the same key.
            If mTerminals.ContainsKey(term.TerminalID) Then
                '' Replace existing one.
                mTerminals(term.TerminalID) = term
            Else
                '' Add new Terminal information.
                mTerminals.Add(term.TerminalID, term)
            End If
        End If

    End Sub
    ''
    ' Get Terminal information by Terminal-id
    '
    ' @return Terminal information. If there is no corresponding terminal
    '         information, return Nothing.
    '
    Public Function getTerminal(ByVal strTermID As String) As ClsTerminal
        ' An unknown id yields Nothing, so callers must test the result; a Nothing id makes
        ' ContainsKey throw ArgumentNullException.
        If mTerminals.ContainsKey(strTermID) Then
            '' Get terminal information.
            Return mTerminals.Item(strTermID.ToString)
        Else
            '' There is no termina information.
            Return Nothing
        End If
    End Function
    ''
    ' Remove Terminal-information
    '
    Private Function removeTerminal(ByVal strTermID As String) As Boolean
        ' Returns True only when an entry with that id existed and was removed.
        If mTerminals.ContainsKey(strTermID) Then
            '' Remove terminal information.
            mTerminals.Remove(strTermID)
            '' Done successfully
            Return True
        Else
            '' There is no terminal information.
            '' Do nothing.
            Return False
        End If
    End Function

    ''
    ' Get All Terminal-information
    '
    Public Function getTerminals() As Dictionary(Of String, ClsTerminal)
        ' Returns the live dictionary itself, so any change a caller makes to it changes this
        ' object's terminal list.
        Return mTerminals
    End Function
    ''
    ' Load data from the configuration information
    '
    Private Sub LoadData(ByVal strFilepath As String)
        Dim cConfInfo As ClsConfigInfo
        ' Reads the global instance, which startup creates and loads from ConfigInfo.xml before
        ' any ClsConfigInfoData is built.
        cConfInfo = gClsConfigInfo

        Me.mCommPortNo = cConfInfo.CommPortNo
        Me.mCommBaudrate = cConfInfo.CommBaudrate
        Me.mCommStopBit = cConfInfo.CommStopBit
        Me.mCommParity = cConfInfo.CommParity
        Me.mCommSendWait = cConfInfo.CommSendWait
        Me.mCommTimeout = cConfInfo.CommTimeout
        Me.mCommRetry = cConfInfo.CommRetry
        Me.mMaxTerminls = cConfInfo.MaxTerminals
        Me.mMaxPoints = cConfInfo.MaxPoints

        Dim termIdList As ArrayList
        termIdList = cConfInfo.GetTerminalIdList

        For Each strTermId As String In termIdList

            ' Ids rejected by ChkTermId produce no terminal at all.
            If cConfInfo.ChkTermId(strTermId) Then

                Dim clsTerm As New ClsTerminal
                clsTerm.TerminalID = strTermId
                ' Terminal-level attributes are fetched one at a time by item name, while the
                ' point call below returns a whole row as an ArrayList.
                clsTerm.Name = cConfInfo.GetTerminal(strTermId, "", "Name")
                clsTerm.SlaveAddress = cConfInfo.GetTerminal(strTermId, "", "SlaveAddress")
                clsTerm.ModelCode = cConfInfo.GetTerminal(strTermId, "", "ModelCode")

                Dim mPointList As ArrayList
                mPointList = cConfInfo.GetPointIdList(strTermId)

                For Each strPointId As String In mPointList

                    ' Nothing or zero-length point ids are skipped, so no point with a blank id is
                    ' created.
                    If strPointId Is Nothing OrElse 0 >= strPointId.Length Then
                        Continue For
                    End If

                    Dim cPoint As New ClsPoint
                    cPoint.PointID = strPointId
                    ' The row's positions follow E_POINT_ITEM_INDEX; every value is copied to the
                    ' point as a string through ToString.
                    Dim arAllData As ArrayList = cConfInfo.GetTerminal(strTermId, strPointId)
                    ' A row must hold at least E_ROW_COUNT (10) entries; a row of 9 leaves every
                    ' field but PointID unset.
                    If E_POINT_ITEM_INDEX.E_ROW_COUNT <= arAllData.Count Then
                        cPoint.Name = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_NAME).ToString()
                        cPoint.MeasureItemId = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_MEASURE_ITEMID).ToString()
                        cPoint.RegisterAddress = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_REGISTER_ADDRESS).ToString()
                        cPoint.RegisterLength = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_REGISTER_LENGTH).ToString()
                        cPoint.MeasureType = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_MEASURE_TYPE).ToString()
                        cPoint.Unit = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_UNIT).ToString()
                        cPoint.Multiplier = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_MULTIPLIER).ToString()
                        cPoint.NumDecimalPlace = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_NUM_DECIMAL_PLACE).ToString()
                        cPoint.MaximumCountValue = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_MAXIMUM_COUNT_VALUE).ToString()
                        cPoint.CircuitNo = arAllData.Item(E_POINT_ITEM_INDEX.E_ROW_CIRCUIT_NO).ToString()
                    End If
                    ' Add point
                    clsTerm.addPoint(cPoint)
                Next

                ' Add terminal
                addTerminal(clsTerm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Positions in a point row, from 0 for the name to 9 for the circuit number; E_ROW_COUNT (10)
    ''' is the minimum row length, not a column.
    ''' </summary>
    Private Enum E_POINT_ITEM_INDEX As Integer
        E_ROW_NAME = 0
        E_ROW_MEASURE_ITEMID
        E_ROW_REGISTER_ADDRESS
        E_ROW_REGISTER_LENGTH
        E_ROW_MEASURE_TYPE
        E_ROW_UNIT
        E_ROW_MULTIPLIER
        E_ROW_NUM_DECIMAL_PLACE
        E_ROW_MAXIMUM_COUNT_VALUE
        E_ROW_CIRCUIT_NO
        E_ROW_COUNT
    End Enum

End Class
