' Stand-in, for builds off Windows only, for the ACE OLE DB provider ("Microsoft.ACE.OLEDB.12.0")
' that Form1 reads workbooks through: Mono's System.Data.OleDb is not implemented, and the provider
' is a Windows component. The reading of .xlsx and .xls is handed on to ExcelDataReader.
' OleDbConnection and OleDbSchemaGuid stand in the global namespace, the command and the adapter in
' the namespace OleDb: Visual Basic binds Form1's names to them before its Imports.

Public Class OleDbConnection
    Implements IDisposable
    Private ReadOnly _Plik As String
    Friend ReadOnly Naglowek As Boolean
    ''' <summary>The rows of each sheet, read whole by Open.</summary>
    Friend ReadOnly Arkusze As New Dictionary(Of String, List(Of Object()))

    Sub New(connectionString As String)
        Dim _Opis As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
        _Plik = _Opis("Data Source")
        Naglowek = _Opis("Extended Properties").ToString.ToUpper.Replace(" ", "").Contains("HDR=YES")
    End Sub

    Public Sub Open()
        Using _Strumien = IO.File.OpenRead(_Plik), _Czytnik = ExcelDataReader.ExcelReaderFactory.CreateReader(_Strumien)
            Do
                Dim _Wiersze As New List(Of Object())
                While _Czytnik.Read()
                    _Wiersze.Add(Enumerable.Range(0, _Czytnik.FieldCount).Select(AddressOf _Czytnik.GetValue).ToArray)
                End While
                Arkusze(_Czytnik.Name) = _Wiersze
            Loop While _Czytnik.NextResult()
        End Using
    End Sub

    ''' <summary>One row per sheet, TABLE_NAME being the sheet's name followed by $.</summary>
    Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
        Dim _Tabela As New DataTable
        _Tabela.Columns.Add("TABLE_NAME")
        For Each _Nazwa In Arkusze.Keys
            _Tabela.Rows.Add(_Nazwa & "$")
        Next
        Return _Tabela
    End Function

    Public Sub Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Arkusze.Clear()
    End Sub
End Class

Public Class OleDbSchemaGuid
    Public Shared ReadOnly Tables As Guid = Guid.NewGuid
End Class

Namespace OleDb
    Public Class OleDbCommand
        Implements IDisposable
        Friend ReadOnly Arkusz As String
        Friend ReadOnly Polaczenie As OleDbConnection

        ''' <summary>Takes "SELECT * FROM [name$]".</summary>
        Sub New(cmdText As String, connection As OleDbConnection)
            Arkusz = Text.RegularExpressions.Regex.Match(cmdText, "\[(.*)\$\]").Groups(1).Value
            Polaczenie = connection
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable
        Private ReadOnly _Polecenie As OleDbCommand

        Sub New(selectCommand As OleDbCommand)
            _Polecenie = selectCommand
        End Sub

        ''' <summary>
        ''' With HDR=YES the sheet's first row names the columns, an empty (or repeated) header cell
        ''' giving F and the column's number; numbers come as Double, text as String, empty cells as DBNull.
        ''' </summary>
        Public Function Fill(dataTable As DataTable) As Integer
            Dim _Wiersze As List(Of Object()) = _Polecenie.Polaczenie.Arkusze(_Polecenie.Arkusz)
            Dim _Naglowek As Boolean = _Polecenie.Polaczenie.Naglowek And _Wiersze.Count > 0
            For k = 1 To If(_Wiersze.Count = 0, 0, _Wiersze(0).Length)
                Dim _Nazwa As String = If(_Naglowek, CStr(_Wiersze(0)(k - 1)), "")
                If _Nazwa = "" OrElse dataTable.Columns.Contains(_Nazwa) Then _Nazwa = "F" & k
                dataTable.Columns.Add(_Nazwa, GetType(Object))
            Next
            For Each _Wiersz In _Wiersze.Skip(If(_Naglowek, 1, 0))
                dataTable.Rows.Add(_Wiersz.Select(Function(v) If(v, DBNull.Value)).ToArray)
            Next
            Return dataTable.Rows.Count
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
