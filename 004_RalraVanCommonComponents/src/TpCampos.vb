''' <summary>
''' Enumerates four field kinds, Texto, Numero, Data and Boleano, numbered zero to three.
''' </summary>
Public Enum TpCampos
    Texto
    Numero
    Data
    Boleano
End Enum
