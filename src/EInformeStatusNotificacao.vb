''' <summary>
''' Explicit values 1 to 7 keep the codes stable if members are reordered.
''' </summary>
Public Enum EInformeStatusNotificacao
    descontado = 1
    naoPagouSalario = 2
    desligado = 3
    margemExcedida = 4
    outrosMotivos = 5
    afastado = 6
    falecido = 7
End Enum
