''' <summary>
''' Two service origins numbered from one, so zero matches neither member.
''' </summary>
Public Enum EOrigemServico
    Humanus = 1
    Portal = 2
End Enum
