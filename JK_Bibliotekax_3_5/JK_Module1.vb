''' <summary>
''' Switches that the program sets at its start.
''' </summary>
Public Module JK_Module1
    ''' <summary>Errors (#C) reported through Form_Status_Dodaj_Opis also go to the log file.</summary>
    Public _Bledy_Do_Logu As Boolean
    ''' <summary>Errors (#C) reported through Form_Status_Dodaj_Opis bring up the status window.</summary>
    Public _Bledy_Do_Statusu As Boolean
    Public _Wspolpraca_Z_Optima As Boolean
    Public _Sprawdzac_Wersje As Boolean
End Module
