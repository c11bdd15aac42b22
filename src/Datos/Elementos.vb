Namespace Datos.Elementos
    ''' <summary>A point of a drawing, on the layer of the given index.</summary>
    Public Class Punto
        Public Datos As Estructuras.Puntos.PuntoGenerico

        Public Sub New(ByVal Coordenadas As Estructuras.Elementos.Punto, ByVal IndiceCapa As Integer)
            Datos.Coordenadas = Coordenadas
        End Sub
    End Class
End Namespace
