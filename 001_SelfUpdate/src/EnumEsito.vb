''' <summary>
''' Outcome codes whose numbers are written into the Esito node of InfoSetup.xml.
''' </summary>
Public Enum EnumEsito As Integer
    Ok = 1
    Errore = 2
    Eseguito_da_altro_Pc = 3
End Enum
