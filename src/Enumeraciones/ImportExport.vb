Namespace Enumeraciones.ImportExport
    ''' <summary>Field separator of the coordinate lists.</summary>
    Public Enum Separadores
        comas
        espacios
    End Enum

    ''' <summary>Conversions of the window's format list, shown by name.</summary>
    Public Enum TiposFormatos
        X_Y_Z_C
        GSI_16
        GSI_8
        X_Y_Z
        X_Y_Z_2
        DXF
        GSI_OBSERV
        BAK_ALL
    End Enum
End Namespace

Namespace Enumeraciones.Import_Export
    ''' <summary>Kind of a GSI observation line. 0 is left for a line that is not recognised.</summary>
    Public Enum TipoLineaObsGSI
        RW1 = 1 'Linea de estacion
        RW5 'Linea de punto visado
        RE 'Linea de referencia
        Codigo 'Linea de codigo
    End Enum
End Namespace
