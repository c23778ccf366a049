''' <summary>
''' Parameter scope levels; Global is bracketed as a VB keyword and is zero.
''' </summary>
Public Enum ETipoParametro
    [Global] = 0
    Empresa = 1
    Fillial = 2
End Enum
