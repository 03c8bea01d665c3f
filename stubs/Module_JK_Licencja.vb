''' <summary>
''' Stand-in for the maker's licence service, which is not to be had here: it always refuses, so the
''' program stays in demo mode with licence version 0.
''' </summary>
Public Module Module_JK_Licencja
    Public ReadOnly _Licencja_WersjaNr As Integer = 0

    Public Function JK_Czy_Demo() As Boolean
        Return True
    End Function
End Module
