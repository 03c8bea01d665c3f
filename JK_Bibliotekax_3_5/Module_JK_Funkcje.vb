Imports System.Text
Public Module Module_JK_Funkcje
    ''' <summary>
    ''' Reversible cipher of stored settings: the text's UTF-8 bytes XOR the key's, in Base64.
    ''' Szyfruj = False turns such a value back. An empty text stays empty.
    ''' </summary>
    Public Function JK_Kr(ByVal Tekst As String, ByVal Szyfruj As Boolean, Optional ByVal Klucz As String = "") As String
        If Tekst & "" = "" Then Return ""
        If Klucz = "" Then Klucz = "JK_Bibliotekax_3_5"
        Dim k = Encoding.UTF8.GetBytes(Klucz)
        Dim b As Byte() = If(Szyfruj, Encoding.UTF8.GetBytes(Tekst), Convert.FromBase64String(Tekst))
        For i = 0 To b.Length - 1
            b(i) = b(i) Xor k(i Mod k.Length)
        Next
        Return If(Szyfruj, Convert.ToBase64String(b), Encoding.UTF8.GetString(b))
    End Function

    ''' <summary>Domyslna where the value is Nothing or DBNull.</summary>
    Public Function JK_Null(ByVal Wartosc As Object, ByVal Domyslna As Object) As Object
        Return IIf(Wartosc Is Nothing OrElse IsDBNull(Wartosc), Domyslna, Wartosc)
    End Function

    Public Function JK_MAX(ByVal a As Double, ByVal b As Double) As Double
        Return Math.Max(a, b)
    End Function
End Module
