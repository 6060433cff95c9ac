' Stand-in for Excel's interop assembly (Microsoft.Office.Interop.Excel): there is neither Excel
' nor COM on these machines. It holds only the members that the program calls, reads the workbook
' file with ExcelDataReader and gives each cell's shown text with ExcelNumberFormat.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports ExcelDataReader
Imports ExcelNumberFormat

Public Class Application
    Public ReadOnly Property Workbooks As New Workbooks

    Public Sub Quit()
    End Sub
End Class

Public Class Workbooks
    Public Function Open(Filename As String) As Workbook
        Dim wb As New Workbook
        Using stream = File.OpenRead(Filename), reader = ExcelReaderFactory.CreateReader(stream)
            Do
                Dim ws As New Worksheet With {.Name = reader.Name}
                While reader.Read()
                    Dim row(reader.FieldCount - 1) As Range
                    For column = 0 To reader.FieldCount - 1
                        row(column) = New Range(reader.GetValue(column), reader.GetNumberFormatString(column))
                    Next
                    ws.Rows.Add(row)
                End While
                wb.Sheets.Add(ws)
            Loop While reader.NextResult()
        End Using
        Return wb
    End Function
End Class

Public Class Workbook
    Public ReadOnly Property Sheets As New Sheets

    Public Sub Close(SaveChanges As Boolean)
    End Sub
End Class

' In the workbook's order; Sheets(name) throws KeyNotFoundException for a name it doesn't hold.
Public Class Sheets
    Inherits KeyedCollection(Of String, Worksheet)

    Protected Overrides Function GetKeyForItem(ws As Worksheet) As String
        Return ws.Name
    End Function
End Class

Public Class Worksheet
    Public Property Name As String
    Friend ReadOnly Rows As New List(Of Range())

    ' 1-based, as in Excel; a cell past the read rows and columns is empty.
    Public ReadOnly Property Cells(RowIndex As Integer, ColumnIndex As Integer) As Range
        Get
            If RowIndex <= Rows.Count AndAlso ColumnIndex <= Rows(RowIndex - 1).Length Then Return Rows(RowIndex - 1)(ColumnIndex - 1)
            Return New Range(Nothing, Nothing)
        End Get
    End Property
End Class

Public Class Range
    Public ReadOnly Property Value As Object
    Private ReadOnly numberFormat As String

    Friend Sub New(value As Object, numberFormat As String)
        Me.Value = value
        Me.numberFormat = numberFormat
    End Sub

    ' The text Excel shows: the value with the cell's number format, in the current culture.
    Public ReadOnly Property Text As String
        Get
            If Value Is Nothing Then Return ""
            Dim format As New NumberFormat(numberFormat)
            If Not format.IsValid Then Return Convert.ToString(Value, CultureInfo.CurrentCulture)
            Return format.Format(Value, CultureInfo.CurrentCulture)
        End Get
    End Property
End Class
