' Stand-in for Microsoft Excel, which is a host program that cannot run on this machine, and there
' is no COM. It gives the members of Microsoft.Office.Interop.Excel that the case generators call,
' and reads the real workbook (.xlsx, .xlsm, .xls) through the ExcelDataReader package.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports ExcelDataReader

Namespace Microsoft.Office.Interop.Excel

    ' An empty COM class. Deriving from it makes Application a COM object to the runtime, so that
    ' the generators' Marshal.ReleaseComObject accepts it; under Mono it is created through
    ' CoCreateInstance of the ole32 stand-in (stubs/ole32).
    <ComImport(), Guid("d54dcf83-0dcb-461f-a242-879f65d13b99")>
    Public Class ComObject
    End Class

    ' CreateObject("Excel.Application") finds this class by its ProgId.
    <ProgId("Excel.Application")>
    Public Class Application
        Inherits ComObject

        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean
        Public ReadOnly Property Workbooks As New Workbooks()

        ' The sheets of the workbook opened last.
        Public ReadOnly Property Sheets As Sheets
            Get
                Return Workbooks.Last.Sheets
            End Get
        End Property

        ' The workbooks were read whole when they were opened, so nothing is left to close.
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Friend Last As Workbook

        Public Function Open(ByVal Filename As String) As Workbook
            Last = New Workbook(Filename)
            Return Last
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Sheets As New Sheets()

        Friend Sub New(ByVal Filename As String)
            Using stream As FileStream = File.Open(Filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                    Do
                        Dim rows As New List(Of Object())
                        While reader.Read()
                            Dim row(reader.FieldCount - 1) As Object
                            For column As Integer = 0 To reader.FieldCount - 1
                                row(column) = reader.GetValue(column)
                            Next
                            rows.Add(row)
                        End While
                        Sheets.ByName(reader.Name) = New Worksheet(rows)
                    Loop While reader.NextResult()
                End Using
            End Using
        End Sub
    End Class

    Public Class Sheets
        ' Excel matches sheet names without regard to case.
        Friend ByName As New Dictionary(Of String, Worksheet)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal Index As String) As Worksheet
            Get
                Dim sheet As Worksheet = Nothing
                If Not ByName.TryGetValue(Index, sheet) Then
                    ' Excel's own error for a sheet that the workbook lacks: DISP_E_BADINDEX.
                    Throw New COMException("Invalid index.", &H8002000B)
                End If
                Return sheet
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private ReadOnly rows As List(Of Object())

        Friend Sub New(ByVal rows As List(Of Object()))
            Me.rows = rows
        End Sub

        ' Row and column count from 1, as in Excel.
        Public ReadOnly Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Dim value As Object = Nothing
                If RowIndex <= rows.Count AndAlso ColumnIndex <= rows(RowIndex - 1).Length Then
                    value = rows(RowIndex - 1)(ColumnIndex - 1)
                End If
                Return New Range(value)
            End Get
        End Property
    End Class

    Public Class Range
        ' A Double for a number, a String for text, Nothing for an empty cell.
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace
