Namespace Colecciones.Dibujo
    ''' <summary>The layers of a drawing.</summary>
    Public Class Capas
    End Class
End Namespace
