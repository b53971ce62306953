Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

''' <summary>
''' Stand-in for Excel (outside code that can't be had here), compiled into Emu4sw1 so that
''' CreateObject("Excel.Application") in clsExcel.vb makes it. It has only the members clsExcel.vb
''' calls, late-bound, and does their work with NPOI: it opens .xls templates and saves real .xls
''' (BIFF8) workbooks. A text put into a cell becomes a number or a date where it reads as one, as
''' in Excel.
''' </summary>
<System.Runtime.InteropServices.ProgId("Excel.Application")> _
Public Class ExcelApplication

    Public Property Visible As Boolean
    Public Property ScreenUpdating As Boolean = True
    Public Property DisplayAlerts As Boolean = True
    Public ReadOnly Property ErrorCheckingOptions As New ExcelErrorCheckingOptions
    Public ReadOnly Property Workbooks As ExcelWorkbooks
    Public Property ActiveWorkbook As ExcelWorkbook

    Public Sub New()
        Workbooks = New ExcelWorkbooks(Me)
    End Sub

    ''' <summary>A whole number, so that Double.Parse reads it in any culture.</summary>
    Public ReadOnly Property Version As String
        Get
            Return "16"
        End Get
    End Property

    ''' <summary>The sheets of the active workbook, or the one of them that Index names.</summary>
    Public ReadOnly Property Sheets(Optional ByVal Index As Object = Nothing) As Object
        Get
            Return If(Index Is Nothing, CObj(ActiveWorkbook.Sheets), ActiveWorkbook.Sheets(Index))
        End Get
    End Property

    Public ReadOnly Property Worksheets As ExcelSheets
        Get
            Return ActiveWorkbook.Sheets
        End Get
    End Property

    Public Sub Quit()
        ActiveWorkbook = Nothing
    End Sub

End Class

Public Class ExcelErrorCheckingOptions
    Public Property BackgroundChecking As Boolean = True
    Public Property NumberAsText As Boolean = True
End Class

Public Class ExcelWorkbooks

    Private ReadOnly mApp As ExcelApplication

    Friend Sub New(ByVal app As ExcelApplication)
        mApp = app
    End Sub

    Public Function Add() As ExcelWorkbook
        Dim book As New HSSFWorkbook()
        book.CreateSheet("Sheet1")
        mApp.ActiveWorkbook = New ExcelWorkbook(mApp, book)
        Return mApp.ActiveWorkbook
    End Function

    Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing) As ExcelWorkbook
        Using stmFile As New IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read)
            mApp.ActiveWorkbook = New ExcelWorkbook(mApp, New HSSFWorkbook(stmFile))
        End Using
        Return mApp.ActiveWorkbook
    End Function

End Class

Public Class ExcelWorkbook

    Private ReadOnly mApp As ExcelApplication
    Friend ReadOnly Book As HSSFWorkbook
    Public ReadOnly Property Sheets As ExcelSheets

    Friend Sub New(ByVal app As ExcelApplication, ByVal bookOpened As HSSFWorkbook)
        mApp = app
        Book = bookOpened
        Sheets = New ExcelSheets(Me)
    End Sub

    ''' <summary>Saves as .xls (BIFF8, FileFormat 56), replacing the file as Excel does with alerts off.</summary>
    Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
        Using stmFile As New IO.FileStream(Filename, IO.FileMode.Create, IO.FileAccess.Write)
            Book.Write(stmFile)
        End Using
    End Sub

    Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        If mApp.ActiveWorkbook Is Me Then
            mApp.ActiveWorkbook = Nothing
        End If
    End Sub

End Class

Public Class ExcelSheets

    Private ReadOnly mWorkbook As ExcelWorkbook

    Friend Sub New(ByVal workbook As ExcelWorkbook)
        mWorkbook = workbook
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mWorkbook.Book.NumberOfSheets
        End Get
    End Property

    ''' <summary>A sheet by its number from 1 or by its name.</summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As ExcelWorksheet
        Get
            Dim intIndex As Integer = If(TypeOf Index Is String, mWorkbook.Book.GetSheetIndex(CStr(Index)), CInt(Index) - 1)
            If intIndex < 0 OrElse intIndex >= Count Then
                Throw New ArgumentException("No sheet " & Index.ToString())
            End If
            Return New ExcelWorksheet(mWorkbook.Book, mWorkbook.Book.GetSheetAt(intIndex))
        End Get
    End Property

    ''' <summary>Adds a sheet after the one given, else before the active one, and makes it active, as Excel does.</summary>
    Public Function Add(Optional ByVal After As ExcelWorksheet = Nothing) As ExcelWorksheet
        Dim book As HSSFWorkbook = mWorkbook.Book
        Dim intActive As Integer = If(After Is Nothing, book.ActiveSheetIndex, After.Index)
        Dim intNumber As Integer = Count + 1
        Do While book.GetSheetIndex("Sheet" & intNumber) >= 0
            intNumber += 1
        Loop
        Dim sheetNew As ISheet = book.CreateSheet("Sheet" & intNumber)
        book.SetSheetOrder(sheetNew.SheetName, intActive)
        book.SetActiveSheet(intActive)
        book.SetSelectedTab(intActive)
        Return New ExcelWorksheet(book, sheetNew)
    End Function

End Class

Public Class ExcelWorksheet

    Private ReadOnly mBook As HSSFWorkbook
    Private ReadOnly mSheet As ISheet

    Friend Sub New(ByVal book As HSSFWorkbook, ByVal sheet As ISheet)
        mBook = book
        mSheet = sheet
    End Sub

    Public Property Name As String
        Get
            Return mSheet.SheetName
        End Get
        Set(ByVal value As String)
            mBook.SetSheetName(mBook.GetSheetIndex(mSheet), value)
        End Set
    End Property

    Public ReadOnly Property Index As Integer
        Get
            Return mBook.GetSheetIndex(mSheet) + 1
        End Get
    End Property

    Public Sub Activate()
        mBook.SetActiveSheet(mBook.GetSheetIndex(mSheet))
    End Sub

    Public ReadOnly Property Cells As ExcelRange
        Get
            Return New ExcelRange(mBook, mSheet, New CellRangeAddress(0, 65535, 0, 255))
        End Get
    End Property

    ''' <summary>A column by its letters, such as "A".</summary>
    Public ReadOnly Property Columns(ByVal Index As Object) As ExcelRange
        Get
            Dim intColumn As Integer = CellReference.ConvertColStringToIndex(CStr(Index))
            Return New ExcelRange(mBook, mSheet, New CellRangeAddress(0, 65535, intColumn, intColumn))
        End Get
    End Property

    ''' <summary>A range by its address, such as "$A$2:$C$5".</summary>
    Public ReadOnly Property Range(ByVal Address As String) As ExcelRange
        Get
            Return New ExcelRange(mBook, mSheet, CellRangeAddress.ValueOf(Address.Replace("$", "")))
        End Get
    End Property

End Class

Public Class ExcelRange

    Private ReadOnly mBook As HSSFWorkbook
    Private ReadOnly mSheet As ISheet
    Private ReadOnly mArea As CellRangeAddress

    Friend Sub New(ByVal book As HSSFWorkbook, ByVal sheet As ISheet, ByVal area As CellRangeAddress)
        mBook = book
        mSheet = sheet
        mArea = area
    End Sub

    ''' <summary>The cell at a row and column counted from 1 within this range.</summary>
    Default Public ReadOnly Property Item(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As ExcelRange
        Get
            Dim intRow As Integer = mArea.FirstRow + RowIndex - 1
            Dim intColumn As Integer = mArea.FirstColumn + ColumnIndex - 1
            Return New ExcelRange(mBook, mSheet, New CellRangeAddress(intRow, intRow, intColumn, intColumn))
        End Get
    End Property

    Public ReadOnly Property Address As String
        Get
            Return New CellReference(mArea.FirstRow, mArea.FirstColumn, True, True).FormatAsString()
        End Get
    End Property

    ''' <summary>Sets one value into every cell, or a 2-D array of values from the range's first cell.</summary>
    Public WriteOnly Property Value As Object
        Set(ByVal objValue As Object)
            Dim objValues As Array = TryCast(objValue, Array)
            For intRow As Integer = mArea.FirstRow To mArea.LastRow
                For intColumn As Integer = mArea.FirstColumn To mArea.LastColumn
                    If objValues Is Nothing Then
                        SetCell(intRow, intColumn, objValue)
                    Else
                        SetCell(intRow, intColumn, objValues.GetValue(objValues.GetLowerBound(0) + intRow - mArea.FirstRow, objValues.GetLowerBound(1) + intColumn - mArea.FirstColumn))
                    End If
                Next
            Next
        End Set
    End Property

    ''' <summary>The number format of the range; a whole column keeps it for the cells set later.</summary>
    Public WriteOnly Property NumberFormatLocal As String
        Set(ByVal strFormat As String)
            Dim styleFormat As ICellStyle = mBook.CreateCellStyle()
            styleFormat.DataFormat = mBook.CreateDataFormat().GetFormat(strFormat)
            For intColumn As Integer = mArea.FirstColumn To mArea.LastColumn
                mSheet.SetDefaultColumnStyle(intColumn, styleFormat)
            Next
        End Set
    End Property

    Public Sub [Select]()
    End Sub

    Private Sub SetCell(ByVal intRow As Integer, ByVal intColumn As Integer, ByVal objValue As Object)
        Dim rowCell As IRow = If(mSheet.GetRow(intRow), mSheet.CreateRow(intRow))
        Dim cel As ICell = If(rowCell.GetCell(intColumn), rowCell.CreateCell(intColumn))
        Dim styleColumn As ICellStyle = mSheet.GetColumnStyle(intColumn)
        If styleColumn IsNot Nothing Then
            cel.CellStyle = styleColumn
        End If
        Dim strValue As String = If(objValue Is Nothing, "", Convert.ToString(objValue))
        Dim dblValue As Double
        Dim dtValue As Date
        If strValue = "" Then
            cel.SetBlank()
        ElseIf Double.TryParse(strValue, dblValue) Then
            cel.SetCellValue(dblValue)
        ElseIf Date.TryParse(strValue, dtValue) Then
            cel.SetCellValue(dtValue)
            If styleColumn Is Nothing Then
                cel.CellStyle = mBook.CreateCellStyle()
                cel.CellStyle.DataFormat = mBook.CreateDataFormat().GetFormat("yyyy/m/d h:mm")
            End If
        Else
            cel.SetCellValue(strValue)
        End If
    End Sub

End Class
