Imports Microsoft.Win32
''' <summary>
''' Settings in the user's registry: key Software\JK_Bibliotekax_3_5, or its subkey Wspolne for the
''' settings common to all programs (Wspolny = True).
''' </summary>
Public Module JK_Rejestry
    Private Function Klucz(ByVal Wspolny As Boolean) As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\JK_Bibliotekax_3_5" & IIf(Wspolny, "\Wspolne", ""))
    End Function

    ''' <summary>The value of the setting; "" where it is missing.</summary>
    Public Function Rejestr_Odczytaj(ByVal Nazwa As String, ByVal Wspolny As Boolean) As String
        Using k = Klucz(Wspolny)
            Return k.GetValue(Nazwa, "").ToString
        End Using
    End Function

    Public Sub Rejestr_Zapisz(ByVal Nazwa As String, ByVal Wartosc As Object, ByVal Wspolny As Boolean)
        Using k = Klucz(Wspolny)
            k.SetValue(Nazwa, Wartosc & "")
        End Using
    End Sub

    Public Function Rejestr_Czy_jest(ByVal Nazwa As String, ByVal Wspolny As Boolean) As Boolean
        Using k = Klucz(Wspolny)
            Return k.GetValue(Nazwa) IsNot Nothing
        End Using
    End Function

    ''' <summary>The folder of the ERP program (setting Sciezka_Optima).</summary>
    Public Function Rejestr_Odczytaj_Sciezka_Optima() As String
        Return Rejestr_Odczytaj("Sciezka_Optima", False)
    End Function
End Module
