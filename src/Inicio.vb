' Startup entry point that sets up constants from the application folder, creates the import and
' export folders if they are missing, then shows the start dialog modally.
Option Explicit On 

Imports Dorsario.PocketData.PC
Imports InicioLib
Imports InicioLib.PDConstantes

Module Inicio

    Public Sub main()
        Try
            ' Runs before the folder checks, which rely on the initialized values.
            Call IniciarPDConstantes(Application.StartupPath)

            'Crear directorios de impotacion y exportacion
            If Not DirectorioImport.Exists Then
                DirectorioImport.Create()
                DirectorioImport.Refresh()
            End If
            If Not DirectorioExport.Exists Then
                DirectorioExport.Create()
                DirectorioExport.Refresh()
            End If

            Dim Dialogo As New InterfaceInicio

            ' Main ends once this modal dialog closes.
            Call Dialogo.ShowDialog()

        Catch ex As Exception
            ' Any startup failure is only shown in a message box.
            MsgBox("Error en Main " & ex.Message)
        End Try
    End Sub

End Module
