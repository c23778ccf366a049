''' <summary>
''' Discount outcome states, with NaoProcessado at zero as the default.
''' </summary>
Public Enum EInformeStatusDesconto
    NaoProcessado = 0
    Descontado
    DescontadoParcial
    NaoDescontado
End Enum
