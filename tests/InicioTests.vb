''' <summary>
''' Starts the program through its entry point and checks the folders it makes and the window it
''' opens. It runs without PruebaVentana, so the window examined is the one the entry point builds.
''' </summary>
Public Class InicioTests

    <Fact>
    Public Sub Main_CreaLasCarpetasYAbreLaVentanaConLosOchoFormatos()
        IniciarPDConstantes(Application.StartupPath)
        For Each Directorio As IO.DirectoryInfo In {DirectorioImport, DirectorioExport}
            ' The folders are removed, so the program has to create them.
            If Directorio.Exists Then Directorio.Delete(True)
        Next
        Dim Titulo As String = Nothing
        Dim Formatos As New List(Of Object)
        Dim Seleccionado As Integer = -1
        Dim Reloj As New Timer With {.Interval = 50}
        ' Ticks run inside the message loop that the entry point starts. The handler records the
        ' window's title, format list and selection, then closes the window so that Invoke
        ' returns.
        AddHandler Reloj.Tick, Sub()
                                   For Each Abierta As InterfaceInicio In Application.OpenForms.OfType(Of InterfaceInicio).ToArray()
                                       Dim Lista = CType(Abierta.Controls.Find("ListBoxFormatos", True)(0), ComboBox)
                                       Titulo = Abierta.Text
                                       Formatos.AddRange(Lista.Items.Cast(Of Object))
                                       Seleccionado = Lista.SelectedIndex
                                       Abierta.Close()
                                   Next
                               End Sub
        ' No answers are queued, so any message box shown at start would be recorded and fail the
        ' check below.
        Using Respondedor As New Dialogos()
            Reloj.Start()
            GetType(InterfaceInicio).Assembly.EntryPoint.Invoke(Nothing, Nothing)
            Reloj.Dispose()
            Assert.Empty(Respondedor.Mensajes)
        End Using

        Assert.True(IO.Directory.Exists(IO.Path.Combine(Application.StartupPath, "Import")))
        Assert.True(IO.Directory.Exists(IO.Path.Combine(Application.StartupPath, "Export")))
        Assert.Equal("Pocket Data para PC v 1.0", Titulo)
        ' The list holds every TiposFormatos value in declaration order, and the first one is
        ' selected.
        Assert.Equal(New Object() {TiposFormatos.X_Y_Z_C, TiposFormatos.GSI_16, TiposFormatos.GSI_8, TiposFormatos.X_Y_Z, TiposFormatos.X_Y_Z_2, TiposFormatos.DXF, TiposFormatos.GSI_OBSERV, TiposFormatos.BAK_ALL}, Formatos.ToArray())
        Assert.Equal(0, Seleccionado)
    End Sub

End Class
