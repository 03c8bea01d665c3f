Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the program at the stand-ins that tests/run.sh loads (as stubs/start.sh does) and opens
''' its default window once; SQL helpers on the ERP database and the shop database.
''' </summary>
Public Module Srodowisko
    Private _Okno As Form_Fiskal
    Public ReadOnly Sklep As String() = {"localhost", "sklep", "sklep", "sklep"}

    ''' <summary>The program's default Form_Fiskal, shown (so loaded) at the first call.</summary>
    Public Function Okno() As Form_Fiskal
        If _Okno Is Nothing Then
            Environment.SetEnvironmentVariable("OPTIMA_STANDIN", "Host=localhost;Username=postgres;Database=CDN_Firma")
            Dim Ustawienia As New Dictionary(Of String, String) From {
                {"Serwer_Provider", "Npgsql"}, {"Serwer_Nazwa", "localhost"}, {"Serwer_Uzytkownik", "postgres"},
                {"Serwer_Baza_Akronim", "CDN_Firma"}, {"Serwer_Baza_Konfiguracja", "CDN_Firma2"},
                {"Sciezka_Optima", AppDomain.CurrentDomain.BaseDirectory}, {"Nakladka_Operator", "ADMIN"},
                {"Sklep01", String.Join(";", Sklep)}, {"Sklep_FZ01", String.Join(";", Sklep)}, {"Stany Magazynowe", String.Join(";", Sklep)},
                {"Czy generować RO/ZI zamiast PA/FS <Tak/Nie>", "Nie"}, {"Magazyny firma 1", "MAG"}, {"Magazyny firma 2", "MAG_B"}}
            For Each u In Ustawienia
                Rejestr_Zapisz(u.Key, u.Value, False)
            Next
            _Okno = Global.JK_Presta2OPT.My.MyProject.Forms.Form_Fiskal
            _Okno.Show()
        End If
        Return _Okno
    End Function

    Public Sub Optima(ByVal Sql As String, Optional ByVal Firma2 As Boolean = False)
        Tabela_WykonajPolecenie(Sql, Firma2, 0)
    End Sub

    Public Function Optima_Wartosc(ByVal Sql As String) As Object
        Dim t = Tabela_Select(Sql, "(SELECT 1) AS x", "")
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    Public Sub Sklep_Sql(ByVal Sql As String)
        Tabela_WykonajPolecenie_MySQL(Sql, Sklep(0), Sklep(1), Sklep(2), Sklep(3))
    End Sub

    Public Function Sklep_Wartosc(ByVal Sql As String) As Object
        Dim t = Tabela_Select_MySQL(Sql, "DUAL", "", "", Sklep(0), Sklep(1), Sklep(2), Sklep(3))
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    ''' <summary>Runs the checked tasks as a tick does behind the demo check, then unchecks them.</summary>
    Public Sub Uruchom(ByVal ParamArray Zadania() As ToolStripButton)
        For Each z In Zadania
            z.Checked = True
        Next
        GenerujDokumenty.Generuj_Dokumenty()
        For Each z In Zadania
            z.Checked = False
        Next
    End Sub
End Module
