' Stand-in for the ERP's COM API (namespaces CDNBase, CDNHlmn, CDNHeal, OP_KASBOLib), which is not
' to be had here: only the members that GenerujDokumenty calls, working on the stand-in ERP database
' (stubs/optima.sql) named by the setting OPTIMA_STANDIN (an environment variable holding an Npgsql
' connection string). Item(filter) and CreateObject(progId, filter) load by the given SQL filter and
' throw where nothing matches; Save() stores the session's new documents, their lines and new or
' changed contractors; Fiskalizuj() marks the receipt fiscal.
Imports System.Data
Imports Npgsql

Namespace CDNBase
    Public Class Application
        Public Sub LockApp(ByVal Tryb As Integer, ByVal Czas As Integer)
        End Sub

        ''' <summary>Opens the database once, so a login fails where the database can't be had.</summary>
        Public Function Login(ByVal Operator_ As String, ByVal Haslo As String, ByVal Firma As String) As ILogin
            AdoSession.Polaczenie.Dispose()
            Return New ILogin
        End Function

        Public Sub UnlockApp()
        End Sub
    End Class

    Public Class ILogin
        Public Function CreateSession() As AdoSession
            Return New AdoSession
        End Function
    End Class

    Public Class AdoSession
        ''' <summary>Per ProgId: the table and the class of its objects.</summary>
        Private Shared ReadOnly Rodzaje As New Dictionary(Of String, Object()) From {
            {"CDN.DokumentyHaMag", {"TraNag", GetType(CDNHlmn.IDokumentHaMag)}},
            {"CDN.Kontrahenci", {"Kontrahenci", GetType(CDNHeal.Kontrahent)}},
            {"CDN.DefinicjeDokumentow", {"DefDokumenty", GetType(CDNHeal.DefinicjaDokumentu)}},
            {"CDN.FormyPlatnosci", {"FormyPlatnosci", GetType(OP_KASBOLib.FormaPlatnosci)}},
            {"CDN.Kategorie", {"Kategorie", GetType(CDNHeal.Kategoria)}}}
        Friend ReadOnly Nowe As New List(Of Obiekt)

        Friend Shared Function Polaczenie() As NpgsqlConnection
            Polaczenie = New NpgsqlConnection(Environment.GetEnvironmentVariable("OPTIMA_STANDIN"))
            Polaczenie.Open()
        End Function

        ''' <summary>Runs Sql with the values @p0, @p1, ... and gives the first column of the first row.</summary>
        Friend Shared Function Wykonaj(ByVal Sql As String, ByVal ParamArray Wartosci() As Object) As Object
            Using c = Polaczenie(), p As New NpgsqlCommand(Sql, c)
                For i = 0 To Wartosci.Length - 1
                    p.Parameters.AddWithValue("p" & i, If(Wartosci(i), DBNull.Value))
                Next
                Return p.ExecuteScalar
            End Using
        End Function

        ''' <summary>The collection of ProgId or, with Filtr, its object that the filter finds.</summary>
        Public Function CreateObject(ByVal ProgId As String, Optional ByVal Filtr As String = Nothing) As Object
            If Filtr Is Nothing Then
                If ProgId = "CDN.DokumentyHaMag" Then Return New CDNHlmn.DokumentyHaMag(Me, ProgId)
                If ProgId = "CDN.Kontrahenci" Then Return New CDNHeal.Kontrahenci(Me, ProgId)
                Return New Kolekcja(Me, ProgId)
            End If
            Dim Id = Wykonaj("SELECT * FROM cdn." & Rodzaje(ProgId)(0) & " WHERE " & Filtr)
            If Id Is Nothing Then Throw New Exception("Nie znaleziono obiektu " & ProgId & " : " & Filtr)
            Dim o As Obiekt = Activator.CreateInstance(Rodzaje(ProgId)(1))
            o.Sesja = Me
            o.ID = Id
            Return o
        End Function

        Public Sub Save()
            For Each o In Nowe
                o.Zapisz()
            Next
        End Sub
    End Class

    ''' <summary>An object of the database; ID is 0 until it is saved.</summary>
    Public Class Obiekt
        Friend Sesja As AdoSession
        Public ID As Integer

        Friend Overridable Sub Zapisz()
        End Sub
    End Class

    Public Class Kolekcja
        Protected ReadOnly Sesja As AdoSession, ProgId As String

        Public Sub New(ByVal Sesja As AdoSession, ByVal ProgId As String)
            Me.Sesja = Sesja
            Me.ProgId = ProgId
        End Sub

        Public Function Item(ByVal Filtr As String) As Object
            Return Sesja.CreateObject(ProgId, Filtr)
        End Function
    End Class

    ''' <summary>A collection whose AddNew gives a new object of the session, stored by its Save.</summary>
    Public Class Kolekcja(Of T As {Obiekt, New})
        Inherits Kolekcja

        Public Sub New(ByVal Sesja As AdoSession, ByVal ProgId As String)
            MyBase.New(Sesja, ProgId)
        End Sub

        Public Function AddNew() As T
            AddNew = New T With {.Sesja = Sesja}
            Sesja.Nowe.Add(AddNew)
        End Function
    End Class

    ''' <summary>The lines of a document.</summary>
    Public Class ClientCollection
        Inherits List(Of CDNHlmn.ElementHaMag)

        Public Function AddNew() As CDNHlmn.ElementHaMag
            AddNew = New CDNHlmn.ElementHaMag
            Add(AddNew)
        End Function
    End Class
End Namespace

Namespace CDNHlmn
    Public Class DokumentyHaMag
        Inherits CDNBase.Kolekcja(Of IDokumentHaMag)

        Public Sub New(ByVal Sesja As CDNBase.AdoSession, ByVal ProgId As String)
            MyBase.New(Sesja, ProgId)
        End Sub
    End Class

    Public Class IDokumentHaMag
        Inherits CDNBase.Obiekt

        Public Rodzaj, TypDokumentu, Bufor, TypNB, GenerujWZ, Finalny As Integer
        Public NumerObcy, Uwagi As String
        Public WalutaSymbol As String = "PLN"
        Public DataDok, DataWys, DataKur As Object
        Public Podmiot As CDNHeal.Kontrahent
        Public FormaPlatnosci As OP_KASBOLib.FormaPlatnosci
        Public Kategoria As CDNHeal.Kategoria
        Public ReadOnly Numerator As New OP_KASBOLib.INumerator
        Public ReadOnly Elementy As New CDNBase.ClientCollection

        Public ReadOnly Property Session As CDNBase.AdoSession
            Get
                Return Sesja
            End Get
        End Property

        Friend Overrides Sub Zapisz()
            If ID <> 0 Then Return
            ID = CDNBase.AdoSession.Wykonaj("INSERT INTO cdn.TraNag (TrN_Rodzaj, TrN_TypDokumentu, TrN_Bufor, TrN_TypNB, TrN_NumerObcy, TrN_Uwagi, TrN_Waluta, TrN_DataDok, TrN_DataWys, TrN_DataKur, TrN_PodID, TrN_FPlId, TrN_KatID, TrN_DDfId) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13) RETURNING TrN_TrNID",
                Rodzaj, TypDokumentu, Bufor, TypNB, NumerObcy, Uwagi, WalutaSymbol, DataDok, DataWys, DataKur, Podmiot?.ID, FormaPlatnosci?.ID, Kategoria?.ID, Numerator.DefinicjaDokumentu?.ID)
            For Each e In Elementy
                CDNBase.AdoSession.Wykonaj("INSERT INTO cdn.TraElem (TrE_TrNId, TrE_TwrId, TrE_Cena0, TrE_CenaWWD, TrE_Rabat, TrE_Ilosc, TrE_IloscJM) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                    ID, e.TwrId, e.Cena0, e.CenaWWD, e.Rabat, e.Ilosc, e.IloscJM)
            Next
        End Sub

        Public Sub Fiskalizuj()
            CDNBase.AdoSession.Wykonaj("UPDATE cdn.TraNag SET TrN_Fiskalna = 1, TrN_FiskalnaErr = NULL WHERE TrN_TrNID = @p0", ID)
        End Sub
    End Class

    Public Class ElementHaMag
        Friend TwrId As Integer
        Private _TowarKod As String
        Public Cena0, CenaWWD, Rabat, Ilosc, IloscJM As Decimal

        ''' <summary>Throws where CDN.Towary has no item of that code.</summary>
        Public Property TowarKod As String
            Get
                Return _TowarKod
            End Get
            Set(ByVal Kod As String)
                Dim Id = CDNBase.AdoSession.Wykonaj("SELECT Twr_TwrId FROM cdn.Towary WHERE Twr_Kod = @p0", Kod)
                If Id Is Nothing Then Throw New Exception("Nie znaleziono towaru o kodzie " & Kod)
                TwrId = Id
                _TowarKod = Kod
            End Set
        End Property
    End Class
End Namespace

Namespace CDNHeal
    Public Class Kontrahenci
        Inherits CDNBase.Kolekcja(Of Kontrahent)

        Public Sub New(ByVal Sesja As CDNBase.AdoSession, ByVal ProgId As String)
            MyBase.New(Sesja, ProgId)
        End Sub
    End Class

    Public Class Kontrahent
        Inherits CDNBase.Obiekt

        Public Akronim, Nip, Nazwa1, Nazwa2, Nazwa3, Telefon As String
        Public ReadOnly Adres As New Adres

        ''' <summary>Adds the contractor at its first save and updates it at the next.</summary>
        Friend Overrides Sub Zapisz()
            If ID = 0 Then ID = CDNBase.AdoSession.Wykonaj("INSERT INTO cdn.Kontrahenci (Knt_Kod) VALUES (@p0) RETURNING Knt_KntId", Akronim)
            CDNBase.AdoSession.Wykonaj("UPDATE cdn.Kontrahenci SET Knt_Kod = @p0, Knt_Nip = @p1, Knt_Nazwa1 = @p2, Knt_Nazwa2 = @p3, Knt_Nazwa3 = @p4, Knt_Telefon1 = @p5, Knt_Miasto = @p6, Knt_Ulica = @p7, Knt_KodPocztowy = @p8 WHERE Knt_KntId = @p9",
                Akronim, Nip, Nazwa1, Nazwa2, Nazwa3, Telefon, Adres.Miasto, Adres.Ulica, Adres.KodPocztowy, ID)
        End Sub
    End Class

    Public Class Adres
        Public Miasto, Ulica, KodPocztowy As String
    End Class

    Public Class Kategoria
        Inherits CDNBase.Obiekt
    End Class

    Public Class DefinicjaDokumentu
        Inherits CDNBase.Obiekt
    End Class
End Namespace

Namespace OP_KASBOLib
    Public Class FormaPlatnosci
        Inherits CDNBase.Obiekt
    End Class

    Public Class INumerator
        Public DefinicjaDokumentu As CDNHeal.DefinicjaDokumentu
    End Class
End Namespace
