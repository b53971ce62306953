' Monitor settings layered on ClsRegister: a monitor multiplier and unit, both kept as strings.
' Validation, copying and comparison each call the base class first and then handle these two
' fields. ToDisplayData scales a raw register value by MonitorMulti to get an alarm limit value.
' GetLimitValue supplies the 16-bit or 32-bit register bound used when that scaling overflows.
' ClsRegisterReg derives from this class and reuses both the multiplier and GetLimitValue.
Option Strict On

Imports System.Xml.Serialization

Public Class ClsRegisterTbl
    Inherits ClsRegister

#Region "属性"
    Public Const C_MAX_MONIUNIT_LENGTH As Integer = 10
    ''' <summary>
    ''' Multiplier bounds are inclusive and exclude zero, so "0.000001" passes while "0" fails.
    ''' </summary>
    Private Const C_MIN_MONI_MULTI As Decimal = 0.000001D
    Private Const C_MAX_MONI_MULTI As Decimal = 1000000D
#End Region


#Region "变量"
    Private mMonitorMulti As String
    Private mMonitorUnit As String
#End Region

    Public Sub New()
        MyBase.New()
        ' Empty defaults fail CheckMonitorMulti until a value is assigned, but they pass
        ' CheckMonitorUnit.
        mMonitorMulti = ""
        mMonitorUnit = ""
    End Sub

    Public Property MonitorMulti() As String
        Get
            Return mMonitorMulti
        End Get
        Set(ByVal Value As String)
            mMonitorMulti = Value
        End Set
    End Property

    Public Property MonitorUnit() As String
        Get
            Return mMonitorUnit
        End Get
        Set(ByVal Value As String)
            mMonitorUnit = Value
        End Set
    End Property

#Region "clone"
    Public Overloads Function Clone() As ClsRegisterTbl
        ' Returns a plain ClsRegisterTbl even when called on a ClsRegisterReg through a
        ' ClsRegisterTbl variable.
        Dim desObj As New ClsRegisterTbl
        CopyTo(desObj)
        Return desObj
    End Function

    Public Overloads Sub CopyTo(ByVal desObj As ClsRegisterTbl)
        ' Base fields are copied first, then both monitor fields; ClsRegisterReg.CopyTo calls into
        ' this method for its base part.
        MyBase.CopyTo(desObj)
        With Me
            desObj.mMonitorMulti = .mMonitorMulti
            desObj.mMonitorUnit = .mMonitorUnit
        End With
    End Sub
#End Region

#Region "equal"
    Public Overloads Function CompareData(ByVal desObj As ClsRegisterTbl) As Boolean
        Try
            If Not MyBase.CompareData(desObj) Then
                Return False
            End If
            With Me
                ' Uses ordinal, case-sensitive string comparison. A Nothing field on either side
                ' gives False, through Equals or through the Catch.
                If Not desObj.mMonitorMulti.Equals(.mMonitorMulti) Then
                    Return False
                End If
                If Not desObj.mMonitorUnit.Equals(.mMonitorUnit) Then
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
            If Not MyBase.CheckData() Then
                Return False
            End If

            With Me
                ' Checks run in order after the base check and stop at the first failure.
                If Not CheckMonitorMulti(.mMonitorMulti) Then
                    Return False
                End If

                If Not CheckMonitorUnit(.mMonitorUnit) Then
                    Return False
                End If
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function CheckMonitorMulti(ByVal src As String) As Boolean
        Dim multi As Decimal
        Try
            If Not ClsDataTools.DecimalTryParse(src, multi) Then
                Return False
            End If
            If Not ClsDataTools.CheckRange(multi, C_MIN_MONI_MULTI, C_MAX_MONI_MULTI) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function CheckMonitorUnit(ByVal src As String) As Boolean
        Try
            ' Enforces a byte-length limit of 10 under Encoding.Default; empty text passes.
            If Not ClsDataTools.CheckString(src, C_MAX_MONIUNIT_LENGTH) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '//*******************************************
    '//函数功能：  从寄存器值推导出报警监视上下限
    '//输入参数：　src----已读取出的寄存器值(字符串，即已检查过，可以转换为浮点数)
    '//输出参数:  无
    '//返回值：　报警上下限值，格式化之后的字符串
    '//*******************************************
    Public Function ToDisplayData(ByVal src As String) As String
        ' ClsRegisterReg declares a ToDisplayData with the same signature, which hides this one
        ' only when called through a ClsRegisterReg variable. Through a ClsRegisterTbl variable,
        ' this version runs and ignores DisplayMulti.
        Dim des As String
        Dim srcV As Decimal
        Dim multiV As Decimal

        Try
            If Not Decimal.TryParse(src, srcV) Then
                Return ""
            End If
            Dim limitFlag As Boolean
            If Not Decimal.TryParse(MonitorMulti, multiV) Then
                Return ""
            End If

            ' The sign chooses the clamp direction if the multiplication overflows.
            If srcV < 0 Then
                limitFlag = False
            Else
                limitFlag = True
            End If

            Try
                ' The result is src × MonitorMulti; for example "-40" with MonitorMulti "0.5"
                ' gives -20.
                srcV = srcV * multiV
            Catch oe As OverflowException
                ' On overflow, the raw value is replaced by the register bound for its sign and
                ' multiplied again. A failure there reaches the outer Catch and returns "".
                srcV = Me.GetLimitValue(limitFlag)
                srcV = srcV * multiV
            Catch ex As Exception
                Return ""
            End Try

            des = srcV.ToString
            Return des
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Protected Function GetLimitValue(ByVal limitType As Boolean) As Decimal
        Dim limitV As Decimal
        Try
            ' Only a value equal to the string "1" selects the 16-bit bounds of -32768 and 32767.
            ' Anything else, including Nothing, selects the 32-bit bounds.
            If "1".Equals(RegisterLength) Then
                ' False selects the minimum and True the maximum, matching the sign test in both
                ' ToDisplayData methods.
                If Not limitType Then
                    limitV = ClsDataTools.C_MIN_REGISTER_VALUE_1
                Else
                    limitV = ClsDataTools.C_MAX_REGISTER_VALUE_1
                End If
            Else
                If Not limitType Then
                    limitV = ClsDataTools.C_MIN_REGISTER_VALUE_2
                Else
                    limitV = ClsDataTools.C_MAX_REGISTER_VALUE_2
                End If
            End If
            Return limitV
        Catch ex As Exception
            Return 0D
        End Try
    End Function

End Class
