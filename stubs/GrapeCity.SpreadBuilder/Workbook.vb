' Stands in for GrapeCity SpreadBuilder: only the members the report form calls. The cells are
' kept until Save, which hands them to NPOI (HSSF) and writes a real .xls file.
Option Strict Off
Option Explicit On
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

' Namespace GrapeCity.SpreadBuilder (the project's root namespace)

Public Class Style
    ''' <summary>
    ''' Worksheet.Cell creates a Cell the first time a row and column are asked for, keyed as row
    ''' times 65536 plus column, so the sorted dictionary orders cells row by row. Save builds each
    ''' sheet again in NPOI and shares one cell style among all cells with the same alignment, font,
    ''' number format and borders. It maps the enums to NPOI values by their position.
    ''' </summary>
    Public Enum HorzAlignments
        General
        Left
        Right
    End Enum
    Public Enum VertAlignments
        Bottom
    End Enum
    Public Enum BorderLineStyle
        None
        Thin
        Medium
    End Enum
End Class

Public Class Cell
    Public Alignment As Style.HorzAlignments
    Public VertAlignment As Style.VertAlignments
    Public FontSize As Double = 11
    Public FontBold As Boolean
    Public FontName As String = "MS UI Gothic"
    Public NumberFormat As String = ""
    Public BorderTopStyle, BorderBottomStyle, BorderLeftStyle, BorderRightStyle As Style.BorderLineStyle
    Friend Value As Object

    Public Sub SetValue(ByVal objValue As Object)
        Value = objValue
    End Sub
End Class

Public Class Worksheet
    Public Name As String = ""
    Friend ReadOnly Cells As New SortedDictionary(Of Long, Cell)

    Public Function Cell(ByVal intRow As Integer, ByVal intCol As Integer) As Cell
        Dim lngKey As Long = CLng(intRow) * 65536 + intCol
        If Not Cells.ContainsKey(lngKey) Then Cells(lngKey) = New Cell
        Return Cells(lngKey)
    End Function
End Class

Public Class Worksheets
    Friend ReadOnly List As New List(Of Worksheet)

    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As Worksheet
        Get
            Return List(intIndex)
        End Get
    End Property

    Public Function AddNew() As Worksheet
        List.Add(New Worksheet With {.Name = "Sheet" & (List.Count + 1)})
        Return List(List.Count - 1)
    End Function
End Class

Public Class Workbook
    Public ReadOnly Sheets As New Worksheets

    Public Sub Clear()
        Sheets.List.Clear()
    End Sub

    Public Sub Save(ByVal strFile As String)
        Dim wb As New HSSFWorkbook
        Dim dicStyle As New Dictionary(Of String, ICellStyle)
        For Each ws In Sheets.List
            Dim sh = wb.CreateSheet(ws.Name)
            For Each kv In ws.Cells
                Dim c = kv.Value
                Dim row = If(sh.GetRow(kv.Key \ 65536), sh.CreateRow(kv.Key \ 65536))
                Dim xc = row.CreateCell(kv.Key Mod 65536)
                If TypeOf c.Value Is String Then
                    xc.SetCellValue(CStr(c.Value))
                ElseIf c.Value IsNot Nothing Then
                    xc.SetCellValue(CDbl(c.Value))
                End If
                Dim strKey As String = String.Join("|", c.Alignment, c.VertAlignment, c.FontSize, c.FontBold, c.FontName,
                    c.NumberFormat, c.BorderTopStyle, c.BorderBottomStyle, c.BorderLeftStyle, c.BorderRightStyle)
                If Not dicStyle.ContainsKey(strKey) Then dicStyle(strKey) = CreateStyle(wb, c)
                xc.CellStyle = dicStyle(strKey)
            Next
        Next
        Using fs As New FileStream(strFile, FileMode.Create, FileAccess.Write)
            wb.Write(fs)
        End Using
    End Sub

    Private Shared Function CreateStyle(ByVal wb As HSSFWorkbook, ByVal c As Cell) As ICellStyle
        Dim cs = wb.CreateCellStyle()
        Dim fnt = wb.CreateFont()
        fnt.FontName = c.FontName
        fnt.FontHeightInPoints = c.FontSize
        fnt.IsBold = c.FontBold
        cs.SetFont(fnt)
        cs.Alignment = {HorizontalAlignment.General, HorizontalAlignment.Left, HorizontalAlignment.Right}(c.Alignment)
        cs.VerticalAlignment = VerticalAlignment.Bottom
        If c.NumberFormat <> "" Then cs.DataFormat = wb.CreateDataFormat().GetFormat(c.NumberFormat)
        Dim bdr = {BorderStyle.None, BorderStyle.Thin, BorderStyle.Medium}
        cs.BorderTop = bdr(c.BorderTopStyle)
        cs.BorderBottom = bdr(c.BorderBottomStyle)
        cs.BorderLeft = bdr(c.BorderLeftStyle)
        cs.BorderRight = bdr(c.BorderRightStyle)
        Return cs
    End Function
End Class
