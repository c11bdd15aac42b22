Namespace Seleccion
    ''' <summary>The elements read from a drawing.</summary>
    Public Class Elementos
        Public Puntos As New List(Of Datos.Elementos.Punto)

        ''' <summary>True when it holds any element.</summary>
        Public Function TieneElementos() As Boolean
            Return Puntos.Count > 0
        End Function
    End Class
End Namespace
