' Stand-in for the Windows-only Excel OLE DB provider (Microsoft.ACE.OLEDB.12.0): reads the workbook with ExcelDataReader.
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace Data.OleDb
    Public Class OleDbConnection
        Friend Plik As IO.Stream, Sciezka As String
        Public Sub New(polaczenie As String)
            Sciezka = Regex.Match(polaczenie, "Data Source=([^;]*)").Groups(1).Value
        End Sub
        Public Sub Open()
            Plik = IO.File.OpenRead(Sciezka)
        End Sub
        Public Sub Close()
            Plik?.Dispose()
        End Sub
        Public Sub Dispose()
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend Zapytanie As String, Polaczenie As OleDbConnection
        Public Sub New(zapytanie As String, polaczenie As OleDbConnection)
            Me.Zapytanie = zapytanie : Me.Polaczenie = polaczenie
        End Sub
        Public Sub Dispose() : End Sub
    End Class

    Public Class OleDbDataAdapter
        Private Polecenie As OleDbCommand
        Public Sub New(polecenie As OleDbCommand)
            Me.Polecenie = polecenie
        End Sub
        Public Sub Fill(tabela As DataTable)
            ' Only SELECT [TOP n] * FROM [sheet$] is understood here, and every cell becomes a
            ' string, whereas the Excel OLE DB provider runs general SQL and gives typed columns.
            Dim zapytanie = Regex.Match(Polecenie.Zapytanie, "SELECT +(TOP +(\d+))? *\* FROM \[(.*)\$\]")
            Dim ile = zapytanie.Groups(2).Value, arkusz = zapytanie.Groups(3).Value
            Dim czytnik = ExcelReaderFactory.CreateReader(Polecenie.Polaczenie.Plik)
            While czytnik.Name <> arkusz
                If Not czytnik.NextResult Then Throw New Exception("Brak arkusza " & arkusz)
            End While
            czytnik.Read()
            For i = 0 To czytnik.FieldCount - 1
                tabela.Columns.Add(czytnik.GetValue(i) & "")
            Next
            While (ile = "" OrElse tabela.Rows.Count < CInt(ile)) AndAlso czytnik.Read
                Dim wiersz = tabela.NewRow
                For i = 0 To czytnik.FieldCount - 1
                    If czytnik.GetValue(i) IsNot Nothing Then wiersz(i) = czytnik.GetValue(i).ToString
                Next
                tabela.Rows.Add(wiersz)
            End While
        End Sub
        Public Sub Dispose() : End Sub
    End Class
End Namespace
