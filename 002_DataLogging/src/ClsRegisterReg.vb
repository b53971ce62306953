' Register settings for data logging, serialized to XML under the root element RegisterInfo. The
' class extends the monitor settings of ClsRegisterTbl with slave address, display multiplier,
' display unit, log flag, overflow flag and the last read value. All values stay strings, so text
' can be loaded and edited before CheckData validates each one through ClsDataTools, after the
' base class has checked its own fields. Clone, CopyTo and CompareData likewise run the base step
' first and then handle this class's fields. ToDisplayData and ToRegisterData convert in opposite
' directions between raw register values and display values, using MonitorMulti together with
' DisplayMulti.
Option Strict On

Imports System.Xml.Serialization


<XmlRoot("RegisterInfo")> Public Class ClsRegisterReg
    Inherits ClsRegisterTbl

#Region "属性"
    ''' <summary>
    ''' The slave address must parse to an integer from 1 to 255 inclusive.
    ''' </summary>
    Private Const C_MIN_SLAVE_ADDRESS As Integer = 1
    Private Const C_MAX_SLAVE_ADDRESS As Integer = 255

    Public Const C_MAX_DISPUNIT_LENGTH As Integer = 10

    ''' <summary>
    ''' Display multiplier bounds. Zero lies outside them, so once CheckData has passed, the
    ''' division in ToDisplayData has a non-zero divisor.
    ''' </summary>
    Private Const C_MIN_DISP_MULTI As Decimal = 0.000001D
    Private Const C_MAX_DISP_MULTI As Decimal = 1000000D

#End Region

#Region "变量"
    Private mSlaveAddress As String
    Private mDisplayMulti As String
    Private mDisplayUnit As String
    Private mLogEnabled As String
    Private mOverflowCheck As String

    ' runtime data
    Private mRegisterValue As String
#End Region


    Public Sub New()
        MyBase.New()

        ' Empty defaults fail every numeric check below until a real value is assigned; only
        ' DisplayUnit passes while empty.
        mSlaveAddress = ""
        mDisplayMulti = ""
        mDisplayUnit = ""
        mLogEnabled = ""
        mOverflowCheck = ""

        mRegisterValue = ""
    End Sub

    Public Property SlaveAddress() As String
        Get
            Return mSlaveAddress
        End Get
        Set(ByVal Value As String)
            mSlaveAddress = Value
        End Set
    End Property

    Public Property DisplayMulti() As String
        Get
            Return mDisplayMulti
        End Get
        Set(ByVal Value As String)
            mDisplayMulti = Value
        End Set
    End Property

    Public Property DisplayUnit() As String
        Get
            Return mDisplayUnit
        End Get
        Set(ByVal Value As String)
            mDisplayUnit = Value
        End Set
    End Property

    Public Property LogEnabled() As String
        Get
            Return mLogEnabled
        End Get
        Set(ByVal Value As String)
            mLogEnabled = Value
        End Set
    End Property

    Public Property OverflowCheck() As String
        Get
            Return mOverflowCheck
        End Get
        Set(ByVal Value As String)
            mOverflowCheck = Value
        End Set
    End Property

    Public Property RegisterValue() As String
        Get
            Return mRegisterValue
        End Get
        Set(ByVal Value As String)
            mRegisterValue = Value
        End Set
    End Property

#Region "clone"
    Public Function Clone() As ClsRegisterReg
        ' Builds a new instance and fills it through CopyTo. Fields that CopyTo does not copy keep
        ' the constructor defaults.
        Dim desObj As New ClsRegisterReg
        CopyTo(desObj)
        Return desObj
    End Function

    Public Overloads Sub CopyTo(ByVal desObj As ClsRegisterReg)
        ' Copies base fields first, then four settings of this class. OverflowCheck and
        ' RegisterValue are not copied, so a clone keeps the empty strings set by its constructor
        ' for them.
        MyBase.CopyTo(desObj)
        With Me
            desObj.mSlaveAddress = .mSlaveAddress
            desObj.mDisplayMulti = .mDisplayMulti
            desObj.mDisplayUnit = .mDisplayUnit
            desObj.mLogEnabled = .mLogEnabled
        End With
    End Sub
#End Region

#Region "equal"
    ''' <summary>
    ''' Shadows hides the base CompareData by name. A call through a ClsRegisterReg variable reaches
    ''' this version, while a call through a ClsRegisterTbl variable compares only the fields known
    ''' to ClsRegisterTbl and its base.
    ''' </summary>
    Public Shadows Function CompareData(ByVal desObj As ClsRegisterReg) As Boolean
        Try
            If Not MyBase.CompareData(desObj) Then
                Return False
            End If
            With Me
                ' Comparison is ordinal, case-sensitive string equality, so "1" and "01" differ
                ' even though both parse to 1. A Nothing field on either side ends in False.
                ' OverflowCheck and RegisterValue are not compared.
                If Not desObj.mSlaveAddress.Equals(.mSlaveAddress) Then
                    Return False
                End If
                If Not desObj.mDisplayMulti.Equals(.mDisplayMulti) Then
                    Return False
                End If
                If Not desObj.mDisplayUnit.Equals(.mDisplayUnit) Then
                    Return False
                End If
                If Not desObj.mLogEnabled.Equals(.mLogEnabled) Then
                    Return False
                End If
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

    Public Overloads Function CheckData() As Boolean
        Try
            ' Stops at the first failing rule, checking base fields first; OverflowCheck and
            ' RegisterValue are not validated here.
            If Not MyBase.CheckData() Then
                Return False
            End If
            With Me
                If Not CheckSlaveAddress(.mSlaveAddress) Then
                    Return False
                End If
                If Not CheckDisplayMulti(.mDisplayMulti) Then
                    Return False
                End If
                If Not CheckDisplayUnit(.mDisplayUnit) Then
                    Return False
                End If
                If Not CheckLogEnabled(.mLogEnabled) Then
                    Return False
                End If
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function CheckSlaveAddress(ByVal src As String) As Boolean
        Dim slave As Integer

        Try
            ' Text is trimmed before parsing, so " 17 " passes, while "0" and "256" fail the range
            ' check.
            If Not ClsDataTools.IntegerTryParse(src, slave) Then
                Return False
            End If
            If Not ClsDataTools.CheckRange(slave, C_MIN_SLAVE_ADDRESS, C_MAX_SLAVE_ADDRESS) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function CheckDisplayMulti(ByVal src As String) As Boolean
        Dim multi As Decimal

        Try
            ' Accepts trimmed decimal text from 0.000001 to 1000000 inclusive; for example "0.5"
            ' passes and "0" fails.
            If Not ClsDataTools.DecimalTryParse(src, multi) Then
                Return False
            End If
            If Not ClsDataTools.CheckRange(multi, C_MIN_DISP_MULTI, C_MAX_DISP_MULTI) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function CheckDisplayUnit(ByVal src As String) As Boolean
        Try
            ' The limit is counted in encoded bytes, not characters, and an empty unit passes.
            If Not ClsDataTools.CheckString(src, C_MAX_DISPUNIT_LENGTH) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function CheckLogEnabled(ByVal src As String) As Boolean
        Dim enabled As Integer
        Try
            ' Only values that parse to 0 or 1 pass; "01" parses to 1 and is accepted.
            If Not ClsDataTools.IntegerTryParse(src, enabled) Then
                Return False
            End If
            If Not ClsDataTools.CheckRange(enabled, 0, 1) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '//*******************************************
    '//函数功能：  从寄存器值推导出表示值
    '//输入参数：　src----已读取出的寄存器值(字符串，即已检查过，可以转换为浮点数)
    '//输出参数:  无
    '//返回值：　表示值，格式化之后的字符串
    '//*******************************************
    Public Function ToDisplayData(ByVal src As String) As String
        Dim des As String
        Dim srcV As Decimal

        Try
            ' Inputs are parsed here without going through CheckData, so an empty or malformed
            ' src, MonitorMulti or DisplayMulti returns "" instead of throwing.
            If Not Decimal.TryParse(src, srcV) Then
                Return ""
            End If
            Dim limitFlag As Boolean
            Dim multi As Decimal
            If Not Decimal.TryParse(MonitorMulti, multi) Then
                Return ""
            End If

            Dim dispmulti = 0D
            If Not Decimal.TryParse(DisplayMulti, dispmulti) Then
                Return ""
            End If

            ' The sign of the raw value picks which register limit replaces it on overflow. Zero
            ' counts as positive but cannot overflow.
            If srcV < 0 Then
                limitFlag = False
            Else
                limitFlag = True
            End If

            Try
                ' The display value is src × MonitorMulti ÷ DisplayMulti. With src 100,
                ' MonitorMulti 0.1 and DisplayMulti 2, this gives 10 and then 5.
                srcV = srcV * multi
                srcV = srcV / dispmulti
            Catch oe As OverflowException
                srcV = Me.GetLimitValue(limitFlag)
                srcV = srcV * multi
                srcV = srcV / dispmulti
            Catch ex As Exception
                Return ""
            End Try
            des = srcV.ToString
            Return des
        Catch ex As Exception
            Return ""
        End Try
    End Function

    '//*******************************************
    '//函数功能：  从显示值推出寄存器值
    '//输入参数：　src----显示值(字符串)
    '//输出参数:  无
    '//返回值：　寄存器值，格式化之后的字符串
    '//*******************************************
    Public Function ToRegisterData(ByVal src As String) As String
        Dim des As String
        Dim srcV As Decimal
        Dim multi As Decimal
        Dim dispmulti = 0D

        Try
            ' Uses the same parsing rule as ToDisplayData: any unparsable input returns "".
            If Not Decimal.TryParse(src, srcV) Then
                Return ""
            End If
            If Not Decimal.TryParse(MonitorMulti, multi) Then
                Return ""
            End If
            If Not Decimal.TryParse(DisplayMulti, dispmulti) Then
                Return ""
            End If

            ' Reverses ToDisplayData: display 5 with DisplayMulti 2 and MonitorMulti 0.1 gives 10
            ' and then 100. No clamping or rounding is applied, so the result may carry a
            ' fraction. On overflow or a zero MonitorMulti, control falls to the Catch and returns
            ' "".
            srcV = srcV * dispmulti
            srcV = srcV / multi
            des = srcV.ToString
            Return des
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
