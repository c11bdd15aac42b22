Namespace Estructuras.Puntos
    Public Structure PuntoDoubleSimple
        Public x As Double
        Public y As Double
        Public z As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.x = x
            Me.y = y
            Me.z = z
        End Sub
    End Structure

    Public Structure PuntoGenerico
        Public Nombre As String
        Public Codigo As String
        Public Coordenadas As Elementos.Punto

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Coordenadas.XYZ = New PuntoDoubleSimple(x, y, z)
        End Sub
    End Structure

    ''' <summary>A GPS point of a BAK file, with its date and time as yyyymmdd and hhmmss.</summary>
    Public Structure PuntoWALKER
        Public Pto As PuntoGenerico
        Public Hora As Integer
        Public Fecha As Integer
        Public Anexo As String
    End Structure
End Namespace

Namespace Estructuras.Elementos
    ''' <summary>Coordinates of a point. -999 marks a coordinate that has not been read.</summary>
    Public Structure Punto
        Public Enum TipoInicializacion
            Vacio
        End Enum

        Public XYZ As Puntos.PuntoDoubleSimple

        Public Sub New(ByVal Tipo As TipoInicializacion)
            If Tipo = TipoInicializacion.Vacio Then XYZ = New Puntos.PuntoDoubleSimple(-999, -999, -999)
        End Sub

        ''' <summary>True once x, y and z have all been read.</summary>
        Public Function EstaCompleto() As Boolean
            Return XYZ.x <> -999 AndAlso XYZ.y <> -999 AndAlso XYZ.z <> -999
        End Function
    End Structure
End Namespace

Namespace Estructuras.Observaciones
    ''' <summary>Readings of a shot: horizontal and vertical angles, distance and target height.</summary>
    Public Structure ObservacionGSI
        Public LH As Double
        Public LV As Double
        Public Dg As Double
        Public m As Double
    End Structure

    Public Structure ObsGSI
        Public Tipo As Enumeraciones.Import_Export.TipoLineaObsGSI
        Public LineaOriginal As String
        Public Codigo As String
        Public Nombre As String
        Public AltAparato As Double
        Public XYZ As Elementos.Punto
        Public Observacion As ObservacionGSI
    End Structure
End Namespace
