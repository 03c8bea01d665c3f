Imports System.Data.Common
Imports MySqlConnector
''' <summary>
''' Queries on the ERP database and on the shops' MySQL databases. The ERP connection comes from the
''' settings Serwer_Provider (ADO.NET provider, System.Data.SqlClient when empty), Serwer_Nazwa,
''' Serwer_Uzytkownik, Serwer_Haslo (through JK_Kr), Serwer_Baza_Akronim (the company database) and
''' Serwer_Baza_Konfiguracja (the second database). A failed query is logged (#C) and gives an empty
''' table.
''' </summary>
Public Module Module_JK_Tabele
    ''' <summary>The connection settings that the settings window edits.</summary>
    Friend ReadOnly Ustawienia_Polaczenia As String() = {"Serwer_Provider", "Serwer_Nazwa", "Serwer_Uzytkownik", "Serwer_Haslo", "Serwer_Baza_Akronim", "Serwer_Baza_Konfiguracja", "Sciezka_Optima", "Nakladka_Operator", "Nakladka_Haslo"}

    Private _Fabryka As DbProviderFactory

    ''' <summary>
    ''' Reads every connection setting afresh at each call, so values saved in the settings window
    ''' hold from the next query on. Konfiguracja = True picks Serwer_Baza_Konfiguracja, else
    ''' Serwer_Baza_Akronim. The connection comes back already open and the caller owns it; a failed
    ''' Open throws to the caller.
    ''' </summary>
    Private Function Polaczenie(ByVal Konfiguracja As Boolean) As DbConnection
        Dim Provider = Rejestr_Odczytaj("Serwer_Provider", False)
        ' Also sets _Fabryka, which Tabela_Select reads just after, so its data adapter comes from
        ' the same provider as this connection.
        _Fabryka = DbProviderFactories.GetFactory(IIf(Provider = "", "System.Data.SqlClient", Provider))
        Dim Tekst = _Fabryka.CreateConnectionStringBuilder
        Tekst("Server") = Rejestr_Odczytaj("Serwer_Nazwa", False)
        Tekst("Database") = Rejestr_Odczytaj(IIf(Konfiguracja, "Serwer_Baza_Konfiguracja", "Serwer_Baza_Akronim"), False)
        Tekst("User Id") = Rejestr_Odczytaj("Serwer_Uzytkownik", False)
        ' The settings window stores names with "Haslo" enciphered by JK_Kr, so the password is
        ' turned back here; an empty stored value stays empty.
        Tekst("Password") = JK_Kr(Rejestr_Odczytaj("Serwer_Haslo", False), False)
        Polaczenie = _Fabryka.CreateConnection
        Polaczenie.ConnectionString = Tekst.ConnectionString
        Polaczenie.Open()
    End Function

    ''' <summary>
    ''' Opens and at once disposes a connection to the company database only to test it; a failure
    ''' goes out as an error (#C), so the log and status-window switches apply to it.
    ''' </summary>
    Private Function Czy_Polaczenie() As Boolean
        Try
            Polaczenie(False).Dispose()
            Return True
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CNie można połączyć się z bazą danych Optimy: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Leaves True in Forma.Tag where the ERP database opens. Where it doesn't and Pytaj is set, the
    ''' settings window lets the user correct the settings, and it tries once more.
    ''' </summary>
    Public Sub Ustal_Connection(ByVal Forma As Form_Pusta, ByVal Pytaj As Boolean)
        Forma.Tag = Czy_Polaczenie()
        ' Pokaz_Opcje shows the settings window modally, so the second try runs only after the
        ' user closes it, and its result replaces Tag whether or not Zapisz was pressed. With
        ' Pytaj = False, or where the second try fails too, Tag stays False.
        If Forma.Tag = False And Pytaj Then
            Forma.Pokaz_Opcje()
            Forma.Tag = Czy_Polaczenie()
        End If
    End Sub

    ''' <summary>
    ''' The Using disposes the connection that Polecenie or Polecenie_MySQL opened once the fill
    ''' ends or throws. This is needed because Fill leaves an already open connection open, so
    ''' without it no connection would be closed.
    ''' </summary>
    Private Function Wypelnij(ByVal Polecenie As DbCommand, ByVal Adapter As DbDataAdapter) As DataTable
        Wypelnij = New DataTable
        Using Polecenie.Connection
            Adapter.SelectCommand = Polecenie
            Adapter.Fill(Wypelnij)
        End Using
    End Function

    Private Sub Wykonaj(ByVal Polecenie As DbCommand)
        Using Polecenie.Connection
            Polecenie.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Joins the parts as given, so each must already be valid SQL; a Warunek or Kolejnosc of only
    ''' spaces leaves out its clause. For example ("id, W_Optimie", "delivery", "1 ORDER BY id", "")
    ''' gives "SELECT id, W_Optimie FROM delivery WHERE 1 ORDER BY id".
    ''' </summary>
    Private Function Zapytanie(ByVal Kolumny As String, ByVal Tabela As String, ByVal Warunek As String, ByVal Kolejnosc As String) As String
        Return "SELECT " & Kolumny & " FROM " & Tabela & IIf(Warunek.Trim <> "", " WHERE " & Warunek, "") & IIf(Kolejnosc.Trim <> "", " ORDER BY " & Kolejnosc, "")
    End Function

    Private Function Polecenie(ByVal Sql As String, ByVal Konfiguracja As Boolean, ByVal Czas As Integer) As DbCommand
        Polecenie = Polaczenie(Konfiguracja).CreateCommand
        Polecenie.CommandText = Sql
        ' A Czas of 0 or below keeps the provider's default timeout.
        If Czas > 0 Then Polecenie.CommandTimeout = Czas
    End Function

    ''' <summary>Konfiguracja = True reads the second database.</summary>
    Public Function Tabela_Select(ByVal Kolumny As String, ByVal Tabela As String, ByVal Warunek As String, Optional ByVal Kolejnosc As String = "", Optional ByVal Konfiguracja As Boolean = False, Optional ByVal Czas As Integer = 0) As DataTable
        Dim Sql = Zapytanie(Kolumny, Tabela, Warunek, Kolejnosc)
        Try
            Dim p = Polecenie(Sql, Konfiguracja, Czas)
            ' _Fabryka is read only after Polecenie has set it; read first, it would be the
            ' previous provider, or Nothing on the first call.
            Return Wypelnij(p, _Fabryka.CreateDataAdapter)
        Catch ex As Exception
            ' Any failure, from opening to filling, ends here with an empty table without columns,
            ' so callers see an error only as a status line.
            Form_Status_Dodaj_Opis("#CBłąd bazy danych: " & Sql & vbNewLine & ex.Message)
            Return New DataTable
        End Try
    End Function

    Public Sub Tabela_WykonajPolecenie(ByVal Sql As String, ByVal Konfiguracja As Boolean, ByVal Czas As Integer)
        Try
            Wykonaj(Polecenie(Sql, Konfiguracja, Czas))
        Catch ex As Exception
            ' The error is reported and not thrown on, so the caller can't tell whether the
            ' statement ran.
            Form_Status_Dodaj_Opis("#CBłąd bazy danych: " & Sql & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Server and login come from the arguments, not the registry, and the password is used as
    ''' given, without JK_Kr.
    ''' </summary>
    Private Function Polecenie_MySQL(ByVal Sql As String, ByVal Serwer As String, ByVal Uzytkownik As String, ByVal Haslo As String, ByVal Baza As String) As MySqlCommand
        Dim Polaczenie As New MySqlConnection(New MySqlConnectionStringBuilder With {.Server = Serwer, .UserID = Uzytkownik, .Password = Haslo, .Database = Baza}.ConnectionString)
        Polaczenie.Open()
        Return New MySqlCommand(Sql, Polaczenie)
    End Function

    Public Function Tabela_Select_MySQL(ByVal Kolumny As String, ByVal Tabela As String, ByVal Warunek As String, ByVal Kolejnosc As String, ByVal Serwer As String, ByVal Uzytkownik As String, ByVal Haslo As String, ByVal Baza As String) As DataTable
        Dim Sql = Zapytanie(Kolumny, Tabela, Warunek, Kolejnosc)
        Try
            Return Wypelnij(Polecenie_MySQL(Sql, Serwer, Uzytkownik, Haslo, Baza), New MySqlDataAdapter)
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd bazy danych " & Baza & ": " & Sql & vbNewLine & ex.Message)
            Return New DataTable
        End Try
    End Function

    Public Sub Tabela_WykonajPolecenie_MySQL(ByVal Sql As String, ByVal Serwer As String, ByVal Uzytkownik As String, ByVal Haslo As String, ByVal Baza As String)
        Try
            Wykonaj(Polecenie_MySQL(Sql, Serwer, Uzytkownik, Haslo, Baza))
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd bazy danych " & Baza & ": " & Sql & vbNewLine & ex.Message)
        End Try
    End Sub
End Module
