' Validation and parsing helpers for the register settings classes, which keep every setting as a
' string and check it through these methods. Text is first converted with IntegerTryParse or
' DecimalTryParse and then bounded with CheckRange. CheckString bounds text by its encoded byte
' count through GetByteLength. Every public method reports failure as False instead of throwing.
' The four register limits below are read by the overflow clamping in ClsRegisterTbl.
Option Strict On

'/// <summary>
'/// 提供数据检查工具和数据类型转换工具
'/// 
'/// </summary>
Public Class ClsDataTools
#Region "属性"
    ''' 寄存器最小值 Int(-2^15)
    Public Const C_MIN_REGISTER_VALUE_1 As Long = -&H8000L

    ''' 寄存器最大值 Int(2^15) -1
    Public Const C_MAX_REGISTER_VALUE_1 As Long = &H7FFFL

    ''' 寄存器DWord 最小值 -2^31
    Public Const C_MIN_REGISTER_VALUE_2 As Long = -&H80000000L

    ''' 寄存器DWord最大值 2^31 -1
    Public Const C_MAX_REGISTER_VALUE_2 As Long = &H7FFFFFFFL

#End Region

#Region "数据范围检查"

    ''' <summary>
    ''' 数据检查范围
    ''' </summary>
    ''' <param name="src">源值</param>
    ''' <param name="min">最小值</param>
    ''' <param name="max">最大值</param>
    Public Shared Function CheckRange(ByVal src As Long, ByVal min As Long, ByVal max As Long) As Boolean
        Try
            ' Both bounds are inclusive: with min 1 and max 255, the values 1 and 255 pass while 0
            ' and 256 fail.
            If src < min Then
                Return False
            End If
            If src > max Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Integer overload, used for parsed slave addresses and enable flags; the same inclusive rule
    ''' applies.
    ''' </summary>
    Public Shared Function CheckRange(ByVal src As Integer, ByVal min As Integer, ByVal max As Integer) As Boolean
        Try
            If src < min Then
                Return False
            End If
            If src > max Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decimal overload, used for multipliers. There a min of 0.000001 keeps zero out, so 0 fails
    ''' while 0.000001 passes.
    ''' </summary>
    Public Shared Function CheckRange(ByVal src As Decimal, ByVal min As Decimal, ByVal max As Decimal) As Boolean
        Try
            If src < min Then
                Return False
            End If
            If src > max Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "数据类型转换"
    '/// <summary>
    '/// 将"src"转换为整形数据"des",转换失败返回"false"
    '/// </summary>
    Public Shared Function IntegerTryParse(ByVal src As String, ByRef des As Integer) As Boolean
        Dim tmp As Integer
        Try
            ' Nothing and whitespace-only input fail before parsing. Surrounding spaces are
            ' trimmed, so " 17 " yields 17.
            If IsNothing(src) Then
                Return False
            End If
            Dim trimmedSrc As String
            trimmedSrc = src.Trim
            If trimmedSrc.Length = 0 Then
                Return False
            End If
            If Not Integer.TryParse(trimmedSrc, tmp) Then
                Return False
            End If
            ' des is written only on success, so a failed call leaves the caller's variable
            ' unchanged.
            des = tmp
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '/// <summary>
    '/// 将"src"转换为小数数据"des",转换失败返回"false"
    '/// </summary>
    Public Shared Function DecimalTryParse(ByVal src As String, ByRef des As Decimal) As Boolean
        Dim tmp As Decimal
        Try
            If IsNothing(src) Then
                Return False
            End If
            Dim trimmedSrc As String
            trimmedSrc = src.Trim
            If trimmedSrc.Length = 0 Then
                Return False
            End If
            ' Decimal.TryParse uses the current culture, so the accepted decimal separator depends
            ' on the machine settings.
            If Not Decimal.TryParse(trimmedSrc, tmp) Then
                Return False
            End If
            des = tmp
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function GetByteLength(ByVal src As String) As Int32
        Try
            ' Counts bytes under Encoding.Default, not characters, so a multi-byte character uses
            ' more of a length limit than an ASCII one.
            Dim encoding As System.Text.Encoding = System.Text.Encoding.Default
            'getstringsize
            Dim len As Int32 = encoding.GetByteCount(src)
            Return len
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Unlike DecimalTryParse, src is not trimmed here and the parsed value is discarded; only
    ''' whether the text parses matters.
    ''' </summary>
    Public Shared Function CheckNumeric(ByVal src As String) As Boolean
        Try
            If IsNothing(src) Then
                Return False
            End If
            If src.Length = 0 Then
                Return False
            End If

            Dim tmp As Decimal
            If Not Decimal.TryParse(src, tmp) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rejects only Nothing and the empty string; whitespace such as " " has length 1 and passes.
    ''' </summary>
    Public Shared Function CheckString(ByVal src As String) As Boolean
        Try
            If IsNothing(src) Then
                Return False
            End If
            If src.Length = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An empty string passes here because its byte count of 0 is within any non-negative limit;
    ''' only Nothing fails. With a limit of 10, ten ASCII letters pass and eleven fail.
    ''' </summary>
    Public Shared Function CheckString(ByVal src As String, ByVal maxLength As Integer) As Boolean
        Try
            If IsNothing(src) Then
                Return False
            End If
            Dim ByteLength As Integer
            ByteLength = GetByteLength(src)
            If ByteLength > maxLength Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
