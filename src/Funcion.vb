Namespace Funcion

    ''' <summary>
    ''' Both classes here declare no members and hold no code.
    ''' </summary>
    Public Class Funcion
    End Class

    Public Class Cadenas
    End Class

End Namespace
