''' <summary>
''' Comunicado is 0, the default before any outcome. Explicit values 1 to 7 keep the outcome codes
''' stable if members are reordered.
''' </summary>
Public Enum EInformeStatusNotificacao
    Comunicado = 0
    descontado = 1
    naoPagouSalario = 2
    desligado = 3
    margemExcedida = 4
    outrosMotivos = 5
    afastado = 6
    falecido = 7
End Enum
