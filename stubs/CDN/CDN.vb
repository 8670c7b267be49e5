' Stand-in for the ERP host's COM API, which can't be had here: plain classes with the members that
' JK_Import_RO3 uses, working on the stand-in database's CDN tables through the connection that
' JK_Bibliotekax_4 opened.
Imports MySqlConnector

Friend Module Baza
    ''' <summary>Runs the statement with the values as parameters @0, @1, ... and gives its first value.</summary>
    Function Wartosc(_SQL As String, ParamArray _Wartosci() As Object) As Object
        Dim _Polecenie As New MySqlCommand(_SQL, JK_Bibliotekax_4._Polaczenie)
        For i = 0 To _Wartosci.Length - 1
            _Polecenie.Parameters.AddWithValue("@" & i, _Wartosci(i))
        Next
        Return _Polecenie.ExecuteScalar
    End Function
End Module

Friend Interface IZapis
    Sub Zapisz()
End Interface

Namespace CDNBase
    Public Class Application
        Public HASPErrorDesc As String = ""

        Public Sub LockApp(_Flagi As Integer, _Czas As Integer)
        End Sub

        Public Sub UnlockApp()
        End Sub

        ''' <summary>Refuses an operator or password that CDN.Operatorzy does not hold, and a company without a database CDN_company.</summary>
        Public Function Login(_Operator As String, _Haslo As String, _Firma As String) As ILogin
            If Wartosc("SELECT COUNT(*) FROM CDN.Operatorzy WHERE Ope_Kod = @0 AND BINARY Ope_Haslo = @1", _Operator, _Haslo) = 0 Then Throw New Exception("Nieprawidłowy operator lub hasło.")
            If Wartosc("SELECT COUNT(*) FROM information_schema.schemata WHERE schema_name = @0", "CDN_" & _Firma) = 0 Then Throw New Exception("Brak firmy " & _Firma & ".")
            Return New ILogin
        End Function
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class ILogin
        Public Function CreateSession() As AdoSession
            Return New AdoSession
        End Function
    End Class

    Public Class ISession
        Private ReadOnly _Kolekcje As New List(Of ICollection)

        Public Function CreateObject(_Nazwa As String, Optional _Opcje As Object = Nothing) As Object
            Dim k As ICollection
            Select Case _Nazwa
                Case "CDN.Towary" : k = New CDNTwrb1.Towary
                Case "CDN.DokumentyHaMag" : k = New CDNHlmn.DokumentyHaMag
                Case "CDN.Kontrahenci" : k = New ICollection("CDN.Kontrahenci", GetType(CDNHeal.IKontrahent))
                Case Else : Throw New ArgumentException("Nieznany obiekt " & _Nazwa)
            End Select
            _Kolekcje.Add(k)
            Return k
        End Function

        ''' <summary>Writes what was added through this session.</summary>
        Public Sub Save()
            For Each k In _Kolekcje
                For Each o As IZapis In k.Dodane
                    o.Zapisz()
                Next
                k.Dodane.Clear()
            Next
        End Sub
    End Class

    Public Class AdoSession
        Inherits ISession
    End Class

    Public Class ICollection
        Private ReadOnly _Tabela As String
        Private ReadOnly _Typ As Type
        Friend ReadOnly Dodane As New ArrayList

        Sub New(_Tabela As String, _Typ As Type)
            Me._Tabela = _Tabela
            Me._Typ = _Typ
        End Sub

        ''' <summary>The first row that meets the SQL condition (its first column is the ID); throws when none does.</summary>
        Public Function Item(_Warunek As String) As Object
            Dim _ID As Object = Wartosc("SELECT * FROM " & _Tabela & " WHERE " & _Warunek)
            If _ID Is Nothing Then Throw New Exception("Nie znaleziono: " & _Warunek)
            Dim o As Object = Activator.CreateInstance(_Typ)
            o.ID = _ID
            Return o
        End Function

        Public Function AddNew(Optional _Opcje As Object = Nothing) As Object
            Dim o As Object = Activator.CreateInstance(_Typ)
            Dodane.Add(o)
            Return o
        End Function

        ''' <summary>The objects added and not yet saved.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return Dodane.Count
            End Get
        End Property
    End Class
End Namespace

Namespace CDNTwrb1
    Public Class Towary
        Inherits CDNBase.ICollection

        Sub New()
            MyBase.New("CDN.Towary", GetType(Towar))
        End Sub
    End Class

    Public Class Towar
        Implements IZapis
        Public ID As Integer
        Public Kod, Nazwa, EAN, JM, KodDostawcy As String
        Public Stawka, StawkaZak As Double
        Public Flaga As Integer

        Private Sub Zapisz() Implements IZapis.Zapisz
            ID = Wartosc("INSERT INTO CDN.Towary (Twr_Kod, Twr_Nazwa, Twr_EAN, Twr_JM, Twr_KodDostawcy, Twr_Stawka, Twr_StawkaZak, Twr_Flaga) VALUES (@0, @1, @2, @3, @4, @5, @6, @7); SELECT LAST_INSERT_ID()",
                         Kod, Nazwa, EAN, JM, KodDostawcy, Stawka, StawkaZak, Flaga)
        End Sub
    End Class
End Namespace

Namespace CDNHlmn
    Public Class DokumentyHaMag
        Inherits CDNBase.ICollection

        Sub New()
            MyBase.New("CDN.DokHaMag", GetType(IDokumentHaMag))
        End Sub
    End Class

    Public Class IDokumentHaMag
        Implements IZapis
        Public ID, Rodzaj, TypDokumentu, Bufor As Integer
        Public Uwagi, NumerPelny As String
        Public Podmiot As CDNHeal.IKontrahent
        Public ReadOnly Elementy As New CDNBase.ICollection("CDN.DokHaMagElem", GetType(IElementHaMag))

        ''' <summary>Numbers the document within its type ("RO/n/year") and writes it with its positions.</summary>
        Private Sub Zapisz() Implements IZapis.Zapisz
            NumerPelny = "RO/" & (Wartosc("SELECT COUNT(*) FROM CDN.DokHaMag WHERE DoN_TypDokumentu = @0", TypDokumentu) + 1) & "/" & Year(Now)
            ID = Wartosc("INSERT INTO CDN.DokHaMag (DoN_Rodzaj, DoN_TypDokumentu, DoN_Bufor, DoN_Uwagi, DoN_PodmiotID, DoN_NumerPelny) VALUES (@0, @1, @2, @3, @4, @5); SELECT LAST_INSERT_ID()",
                         Rodzaj, TypDokumentu, Bufor, Uwagi, Podmiot.ID, NumerPelny)
            For Each e As IElementHaMag In Elementy.Dodane
                Wartosc("INSERT INTO CDN.DokHaMagElem (DoE_DokID, DoE_TowarID, DoE_Ilosc, DoE_CenaT) VALUES (@0, @1, @2, @3)", ID, e.TowarID, e.Ilosc, e.CenaT)
            Next
        End Sub
    End Class

    Public Class IElementHaMag
        Public TowarID As Integer
        Public Ilosc, CenaT As Double

        Public ReadOnly Property TowarKod As String
            Get
                Return Wartosc("SELECT Twr_Kod FROM CDN.Towary WHERE Twr_TwrID = @0", TowarID)
            End Get
        End Property
    End Class

    ''' <summary>Only declared by the program.</summary>
    Public Class Magazyny
    End Class

    Public Class IMagazyn
    End Class
End Namespace

Namespace CDNHeal
    Public Class IKontrahent
        Public ID As Integer
    End Class
End Namespace
