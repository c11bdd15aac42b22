Namespace InicioLib
''' <summary>
''' Settings of the program, loaded from the settings file beside it, and the small window that
''' shows the progress of a conversion.
''' </summary>
Public Module PDConstantes

    ''' <summary>Settings file, one Clave=Valor a line. Relative folders are taken from the program's folder.</summary>
    Private Const ArchivoConfiguracion As String = "PocketData.ini"

    Public DirectorioImport As IO.DirectoryInfo
    Public DirectorioExport As IO.DirectoryInfo
    ''' <summary>Decimal mark of the current regional settings, "." or ",".</summary>
    Public SeparadorDecimalConfigRegional As String

    Private VentanaProgreso As Form
    Private EtiquetaProgreso As Label

    Public Sub IniciarPDConstantes(ByVal Ruta As String)
        For Each Linea As String In IO.File.ReadAllLines(IO.Path.Combine(Ruta, ArchivoConfiguracion))
            Dim Campos() As String = Linea.Split("="c)
            If Campos.Length = 2 Then
                Select Case Campos(0).Trim
                    Case "DirectorioImport" : DirectorioImport = New IO.DirectoryInfo(IO.Path.Combine(Ruta, Campos(1).Trim))
                    Case "DirectorioExport" : DirectorioExport = New IO.DirectoryInfo(IO.Path.Combine(Ruta, Campos(1).Trim))
                End Select
            End If
        Next
        SeparadorDecimalConfigRegional = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Sub

    ''' <summary>Shows Texto in the progress window until ProgresoOcultar hides it.</summary>
    Public Sub ProgresoTxt(ByVal Texto As String)
        If VentanaProgreso Is Nothing OrElse VentanaProgreso.IsDisposed Then
            VentanaProgreso = New Form
            VentanaProgreso.FormBorderStyle = FormBorderStyle.FixedToolWindow
            VentanaProgreso.ControlBox = False
            VentanaProgreso.ShowInTaskbar = False
            VentanaProgreso.StartPosition = FormStartPosition.CenterScreen
            VentanaProgreso.ClientSize = New Drawing.Size(200, 40)
            EtiquetaProgreso = New Label
            EtiquetaProgreso.Dock = DockStyle.Fill
            EtiquetaProgreso.TextAlign = Drawing.ContentAlignment.MiddleCenter
            VentanaProgreso.Controls.Add(EtiquetaProgreso)
        End If
        EtiquetaProgreso.Text = Texto
        VentanaProgreso.Show()
        VentanaProgreso.Refresh()
    End Sub

    Public Sub ProgresoOcultar()
        If Not VentanaProgreso Is Nothing Then VentanaProgreso.Hide()
    End Sub

End Module
End Namespace
