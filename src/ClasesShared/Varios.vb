Namespace ClasesShared
    Public Module Varios
        ''' <summary>
        ''' Reads a number written with "." or "," as its decimal mark, whatever the regional
        ''' settings. Text that is no number throws, as Double.Parse does.
        ''' </summary>
        Public Function DoublePD_Parse(ByVal Texto As String) As Double
            Return Double.Parse(Texto.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module
End Namespace
