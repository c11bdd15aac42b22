Namespace PC
''' <summary>
''' Brings files to PocketData, which takes every file made for it from the export folder.
''' </summary>
Public Class ImportPD
    ''' <summary>
    ''' Turns each run of spaces or tabs into one space, so that a line splits on " " into its
    ''' fields.
    ''' </summary>
    Public Shared Function CompactaCadena(ByVal Cadena As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(Cadena, "[ \t]+", " ")
    End Function

    ''' <summary>
    ''' Copies Fichero into the export folder under its own name. Declining to overwrite an
    ''' existing file leaves it untouched and returns False.
    ''' </summary>
    Public Shared Function Importar_a_PocketData(ByRef Fichero As IO.FileInfo) As Boolean
        Try
            Dim FicheroPD As String = PDConstantes.DirectorioExport.FullName & "\" & Fichero.Name
            Dim FicheroINFO As New IO.FileInfo(FicheroPD)
            If FicheroINFO.Exists Then
                If MsgBox("El archivo de salida " & FicheroPD & " ya existe. ¿Quieres sobrescribirlo?", MsgBoxStyle.YesNo, "Aviso") <> MsgBoxResult.Yes Then Return False
            End If
            Fichero.CopyTo(FicheroPD, True)
            MsgBox("Importacion correcta en " & FicheroINFO.FullName)
            Return True
        Catch ex As Exception
            MsgBox("Error en Importar_a_PocketData " & ex.Message)
            Return False
        End Try
    End Function
End Class
End Namespace
