' Stands in for Microsoft Excel ("Excel.Application" through CreateObject) in SecureStorage's exports: keeps the cell values; SaveAs writes them as CSV (UTF-8), without formatting.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

<ProgId("Excel.Application")>
Public Class Application
    Public Property Visible As Boolean
    Public Property DisplayAlerts As Boolean = True
    Public ReadOnly Property Workbooks As New Workbooks

    Public ReadOnly Property Version As String
        Get
            ' A fixed version string in this stub; Excel reports the version that is installed.
            Return "16.0"
        End Get
    End Property

    ' Sheets of the active (last added) workbook, from 1.
    Public ReadOnly Property Sheets(ByVal index As Integer) As Worksheet
        Get
            Return Workbooks.Active.Sheets(index - 1)
        End Get
    End Property

    ''' <summary>
    ''' Does nothing here, while Excel's Quit closes the application.
    ''' </summary>
    Public Sub Quit()
    End Sub
End Class

Public Class Workbooks
    Friend Active As Workbook

    Public Function Add() As Workbook
        Active = New Workbook
        Return Active
    End Function
End Class

Public Class Workbook
    Friend ReadOnly Sheets As New List(Of Worksheet) From {New Worksheet}

    ' The format (e.g. 56 for .xls) is ignored: the first sheet's used cells go out as CSV.
    Public Sub SaveAs(ByVal Filename As String, Optional ByVal FileFormat As Object = Nothing)
        Dim cells = Sheets(0).Values
        Dim lastRow = 0, lastCol = 0
        For Each k In cells.Keys
            lastRow = Math.Max(lastRow, k.Item1)
            lastCol = Math.Max(lastCol, k.Item2)
        Next
        Dim sb As New StringBuilder
        For r = 1 To lastRow
            For c = 1 To lastCol
                Dim v As Object = Nothing
                cells.TryGetValue(Tuple.Create(r, c), v)
                Dim s = Convert.ToString(v, CultureInfo.InvariantCulture)
                If s.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then s = """" & s.Replace("""", """""") & """"
                sb.Append(If(c > 1, ",", "")).Append(s)
            Next
            sb.Append(ControlChars.CrLf)
        Next
        File.WriteAllText(Filename, sb.ToString(), Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Nothing happens here and SaveChanges is ignored; Excel closes the workbook and may save it
    ''' first.
    ''' </summary>
    Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
    End Sub
End Class

Public Class Worksheet
    Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)

    ' "A1", "A1:H1" or whole columns "A:H".
    Public ReadOnly Property Range(ByVal address As String) As Range
        Get
            Dim m = Regex.Match(address.ToUpperInvariant(), "^([A-Z]+)(\d*)(?::([A-Z]+)(\d*))?$")
            If Not m.Success Then Throw New ArgumentException(address)
            Dim r1 = If(m.Groups(2).Value = "", 1, CInt(m.Groups(2).Value))
            Dim r2 = If(m.Groups(2).Value = "", 1048576, r1)
            If m.Groups(3).Success Then r2 = If(m.Groups(4).Value = "", r2, CInt(m.Groups(4).Value))
            Return New Range(Me, r1, ColumnNo(m.Groups(1).Value), r2, ColumnNo(If(m.Groups(3).Success, m.Groups(3).Value, m.Groups(1).Value)))
        End Get
    End Property

    Public ReadOnly Property Cells(ByVal row As Integer, ByVal column As Integer) As Range
        Get
            Return New Range(Me, row, column, row, column)
        End Get
    End Property

    Private Shared Function ColumnNo(ByVal letters As String) As Integer
        Dim n = 0
        For Each ch In letters
            n = n * 26 + (AscW(ch) - AscW("A"c) + 1)
        Next
        Return n
    End Function
End Class

Public Class Range
    Private ReadOnly oSheet As Worksheet
    Private ReadOnly iRow1, iCol1, iRow2, iCol2 As Integer

    Friend Sub New(ByVal sheet As Worksheet, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
        oSheet = sheet : iRow1 = row1 : iCol1 = col1 : iRow2 = row2 : iCol2 = col2
    End Sub

    Public Property NumberFormatLocal As Object

    Public ReadOnly Property Borders(ByVal index As Integer) As Border
        Get
            ' Each call gives a new Border, so a LineStyle set on it is dropped; Excel draws the
            ' border on the cells.
            Return New Border
        End Get
    End Property

    ' Sets every cell of the range.
    Public WriteOnly Property Value As Object
        Set(ByVal v As Object)
            For r = iRow1 To iRow2
                For c = iCol1 To iCol2
                    ' The same object goes into each cell, so an array lands whole in every cell;
                    ' Excel spreads an array's elements over the cells.
                    oSheet.Values(Tuple.Create(r, c)) = v
                Next
            Next
        End Set
    End Property
End Class

Public Class Border
    Public Property LineStyle As Object
End Class
