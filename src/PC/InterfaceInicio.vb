' Lets the user pick a format conversion or an import and runs it. The format list, separator
' options and buttons all funnel into one of several conversion or import routines, each given a
' file chosen in the shared OpenFileDialog1. The separator field is set by the option buttons and
' the load handler, which refuse commas when the regional decimal separator is not ".". Two
' workflows, for X_Y_Z_C and BAK_ALL, ask for a second file and write _CC and _SC text lists (plus
' _CC_Anexo for BAK_ALL) and a DXF into the export folder. Option Compare Text makes string = and
' <> in this file case-insensitive.
Option Compare Text

Imports Dorsario.PocketData.Enumeraciones.ImportExport
Imports Dorsario.PocketData.Estructuras

Namespace PC
Public Class InterfaceInicio

    ''' <summary>
    ''' Starts as commas, but the load handler and both option handlers switch it to spaces when the
    ''' regional decimal separator is not ".". It is passed to every conversion that takes a
    ''' separator, except the BAK_ALL output, which always uses commas.
    ''' </summary>
    Private SeparadorFicheros As Separadores = Separadores.comas

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Fills the format list and preselects index 0 (X_Y_Z_C), so a format is already selected
    ''' before the user touches the list.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Try
            ' The list holds TiposFormatos values themselves, not text, because
            ' BotonConvertir_Click turns SelectedItem straight back into a TiposFormatos.
            ListBoxFormatos.Items.Add(TiposFormatos.X_Y_Z_C)
            ListBoxFormatos.Items.Add(TiposFormatos.GSI_16)
            ListBoxFormatos.Items.Add(TiposFormatos.GSI_8)
            ListBoxFormatos.Items.Add(TiposFormatos.X_Y_Z)
            ListBoxFormatos.Items.Add(TiposFormatos.X_Y_Z_2)
            ListBoxFormatos.Items.Add(TiposFormatos.DXF)
            ListBoxFormatos.Items.Add(TiposFormatos.GSI_OBSERV)
            ListBoxFormatos.Items.Add(TiposFormatos.BAK_ALL)
            ListBoxFormatos.SelectedIndex = 0
        Catch ex As Exception
            MsgBox("Error en New " & ex.Message)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Hides both panels so no second job can start during this one. The first Select sets the
    ''' dialog filter and the second calls the converter. Finally restores the panels and hides the
    ''' progress text on every exit, including cancel, error or failure.
    ''' </summary>
    Private Sub BotonConvertir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotonConvertir.Click
        Dim TipoFormato As TiposFormatos
        Try
            PanelImporar.Visible = False
            PanelConversion.Visible = False

            PDConstantes.ProgresoTxt("..Convirtiendo ..")

            TipoFormato = ListBoxFormatos.SelectedItem
            Select Case (TipoFormato)
                ' Four formats read GSI input. X_Y_Z_C also shows a prompt, because its workflow
                ' asks for a second GSI file later.
                Case (TiposFormatos.GSI_16), (TiposFormatos.GSI_8), (TiposFormatos.GSI_OBSERV), (TiposFormatos.X_Y_Z_C)
                    OpenFileDialog1.Filter = "GSI (*.gsi)|*.gsi"
                Case (TiposFormatos.X_Y_Z)
                    OpenFileDialog1.Filter = "TXT (*.txt)|*.txt"
                Case (TiposFormatos.X_Y_Z_2)
                    OpenFileDialog1.Filter = "TXT (*.txt)|*.txt|DAT (*.dat)|*.dat"
                Case (TiposFormatos.DXF)
                    OpenFileDialog1.Filter = "DXF (*.dxf)|*.dxf"
                Case (TiposFormatos.BAK_ALL)
                    OpenFileDialog1.Filter = "BAK (*.bak)|*.bak"
                    MsgBox("Selecciona el archivo BAK con los puntos medidos")
            End Select
            ' For X_Y_Z_C this first file holds the keyed base coordinates. Trabajo_Completo asks
            ' for the observations file afterwards.
            If TipoFormato = TiposFormatos.X_Y_Z_C Then
                MsgBox("Selecciona el archivo GSI con las coordenadas de los puntos tecleados")
            End If

            OpenFileDialog1.InitialDirectory = PDConstantes.DirectorioImport.FullName
            OpenFileDialog1.Title = "Conversion de formatos"

            Dim Result As DialogResult = OpenFileDialog1.ShowDialog()
            ' Exit Sub runs inside the Try, so the Finally block still shows the panels again.
            If Result <> DialogResult.OK Then
                Exit Sub
            End If

            Select Case (TipoFormato)
                Case TiposFormatos.X_Y_Z_C
                    ' Trabajo_Completo reads OpenFileDialog1.FileName itself before reopening the
                    ' dialog, so the dialog must still hold this first choice when the call
                    ' starts.
                    If Not Trabajo_Completo(New IO.FileInfo(OpenFileDialog1.FileName), True) Then
                        MsgBox("NO se ha realizado la conversion correctamente", MsgBoxStyle.Critical)
                    End If
                Case TiposFormatos.GSI_16
                    ' GSI_16 and GSI_8 differ only in the second argument. No point array is
                    ' wanted here, and the fourth argument is True, while Trabajo_Completo passes
                    ' False and collects the points.
                    If Not Convertir_GSI_a_X_Y_Z(New IO.FileInfo(OpenFileDialog1.FileName), False, Nothing, True, SeparadorFicheros) Then
                        MsgBox("NO se ha realizado la conversion correctamente", MsgBoxStyle.Critical)
                    End If
                Case TiposFormatos.GSI_8
                    If Not Convertir_GSI_a_X_Y_Z(New IO.FileInfo(OpenFileDialog1.FileName), True, Nothing, True, SeparadorFicheros) Then
                        MsgBox("NO se ha realizado la conversion correctamente", MsgBoxStyle.Critical)
                    End If
                Case TiposFormatos.X_Y_Z
                    If Not Convertir_X_Y_Z_a_GSI(New IO.FileInfo(OpenFileDialog1.FileName), SeparadorFicheros) Then
                        MsgBox("NO se ha realizado la conversion correctamente", MsgBoxStyle.Critical)
                    End If
                Case TiposFormatos.X_Y_Z_2
                    ' X_Y_Z_2 uses the same DXF writer that both multi-file workflows call last.
                    If Not Convertir_X_Y_Z_C_a_DXF(New IO.FileInfo(OpenFileDialog1.FileName), SeparadorFicheros) Then
                        MsgBox("NO se ha realizado la conversion correctamente", MsgBoxStyle.Critical)
                    End If
                Case TiposFormatos.DXF
                    If Not Convertir_DXF_a_GSI(New IO.FileInfo(OpenFileDialog1.FileName)) Then
                        MsgBox("NO se ha realizado la conversion correctamente", MsgBoxStyle.Critical)
                    End If
                Case TiposFormatos.GSI_OBSERV
                    If Not Convertir_GSI_a_Obs(New IO.FileInfo(OpenFileDialog1.FileName)) Then
                        MsgBox("NO se ha realizado la conversion correctamente", MsgBoxStyle.Critical)
                    End If
                Case TiposFormatos.BAK_ALL
                    If Not Me.Trabajo_GPS_WALKER(New IO.FileInfo(OpenFileDialog1.FileName)) Then
                        MsgBox("NO se ha realizado la conversion correctamente", MsgBoxStyle.Critical)
                    End If
            End Select

        Catch ex As Exception
            ' Any exception ends here, and the panels and progress text are still restored by
            ' Finally.
            MsgBox("Error en BotonConvertir_Click " & ex.Message)
        Finally
            PanelImporar.Visible = True
            PanelConversion.Visible = True

            PDConstantes.ProgresoOcultar()

        End Try

    End Sub

    ''' <summary>
    ''' The three IMPORTAR buttons copy a file of their kind, picked in the import folder, into the
    ''' export folder, where PocketData takes it.
    ''' </summary>
    Private Sub BotonImportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BotonImportDXF.Click, BotonImportMDT.Click, BotonImportPuntos.Click
        ' The panels are hidden during the import and always shown again in Finally.
        Try
            PanelImporar.Visible = False
            PanelConversion.Visible = False

            ' The sender tells which button was pressed. Anything that is not the DXF or MDT
            ' button gets the TXT/DAT filter.
            If sender Is BotonImportDXF Then
                OpenFileDialog1.Filter = "DXF (*.dxf)|*.dxf"
            ElseIf sender Is BotonImportMDT Then
                OpenFileDialog1.Filter = "MDT (*.mdt)|*.mdt"
            Else
                OpenFileDialog1.Filter = "TXT (*.txt)|*.txt|DAT (*.dat)|*.dat"
            End If
            OpenFileDialog1.InitialDirectory = PDConstantes.DirectorioImport.FullName
            OpenFileDialog1.Title = "Importar a Pocket Data"

            If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            End If

            ' A False result only produces a message, and the panels are restored either way.
            If Not ImportPD.Importar_a_PocketData(New IO.FileInfo(OpenFileDialog1.FileName)) Then
                MsgBox("NO se ha realizado la importacion correctamente", MsgBoxStyle.Critical)
            End If

        Catch ex As Exception
            MsgBox("Error en BotonImportar_Click " & ex.Message)
        Finally
            PanelImporar.Visible = True
            PanelConversion.Visible = True
        End Try

    End Sub

    ''' <summary>
    ''' Numbers are joined into lines with &amp;, which uses the regional format. With a comma
    ''' decimal, 12,5 written next to a comma separator would read back as two fields. So choosing
    ''' commas under such a setting is reverted to spaces.
    ''' </summary>
    Private Sub OpcionSeparadoComas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpcionSeparadoComas.Click

        If OpcionSeparadoComas.Checked = True Then
            SeparadorFicheros = Separadores.comas
            If PDConstantes.SeparadorDecimalConfigRegional <> "." Then
                MsgBox("La configuracion regional actual no permite datos separados por comas")
                SeparadorFicheros = Separadores.espacios
                ' Setting Checked in code does not raise the other button's Click, so the field is
                ' set explicitly just above.
                OpcionSeparadoEspacios.Checked = True
            End If
        Else
            SeparadorFicheros = Separadores.espacios
        End If

    End Sub

    ''' <summary>
    ''' This mirrors the comma handler. When spaces is cleared it falls back to commas under the
    ''' same regional check.
    ''' </summary>
    Private Sub OpcionSeparadoEspacios_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpcionSeparadoEspacios.Click

        If OpcionSeparadoEspacios.Checked = True Then
            SeparadorFicheros = Separadores.espacios
        Else
            SeparadorFicheros = Separadores.comas
            If PDConstantes.SeparadorDecimalConfigRegional <> "." Then
                MsgBox("La configuracion regional actual no permite datos separados por comas")
                SeparadorFicheros = Separadores.espacios
                OpcionSeparadoEspacios.Checked = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the regional rule at startup, replacing the comma default before the user converts
    ''' anything.
    ''' </summary>
    Private Sub InterfaceInicio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If PDConstantes.SeparadorDecimalConfigRegional <> "." Then
            OpcionSeparadoEspacios.Checked = True
            SeparadorFicheros = Separadores.espacios
        End If

    End Sub

    ''' <summary>
    ''' Reads base points from the first GSI and radiated points from an observations GSI. It writes
    ''' both sets to _CC (with codes) and _SC (without) lists, then builds a DXF from the _CC list.
    ''' It returns False on any failure or cancel, including after an exception, since the Catch has
    ''' no Return.
    ''' </summary>
    Private Function Trabajo_Completo(ByRef Fichero As IO.FileInfo, ByVal Codigos As Boolean) As Boolean
        Dim EscritorCC, EscritorSC As IO.StreamWriter

        Try
            Dim PtosBase() As Puntos.PuntoGenerico
            Dim PtosRadiados() As Puntos.PuntoGenerico

            ' Reads the first dialog's file before the dialog is reused below. PtosBase is
            ' expected back from this call, and False as the fourth argument differs from the
            ' direct GSI conversions.
            If Convertir_GSI_a_X_Y_Z(New IO.FileInfo(OpenFileDialog1.FileName), True, PtosBase, False, SeparadorFicheros) Then
            Else
                MsgBox("NO se ha realizado la conversion correctamente. Error al leer las bases", MsgBoxStyle.Critical)
                Return False
            End If

            MsgBox("Selecciona el archivo GSI con las observaciones")
            OpenFileDialog1.Filter = "GSI (*.gsi)|*.gsi"
            OpenFileDialog1.InitialDirectory = PDConstantes.DirectorioImport.FullName
            OpenFileDialog1.Title = "Conversion de formatos"

            Dim Result As DialogResult = OpenFileDialog1.ShowDialog()
            If Result <> DialogResult.OK Then
                Return False
            End If

            Dim Fic As New IO.FileInfo(OpenFileDialog1.FileName)
            ' The radiated points are taken from the observations file chosen in the second
            ' dialog.
            If Convertir_GSI_a_XYZ_2(Fic, PtosRadiados) Then
            Else
                MsgBox("NO se ha realizado la conversion correctamente. Error al calcular los radiados", MsgBoxStyle.Critical)
                Return False
            End If

            Dim j As Integer
            Dim K As Integer


            ' Every base gets code TEC, replacing whatever it had. Radiated points keep their own
            ' code, and only empty ones become SIN, so each _CC line ends with a non-empty code.
            For j = 0 To PtosBase.Length - 1 'Asignar codigo TEC = base
                PtosBase(j).Codigo = "TEC"
            Next
            For K = 0 To PtosRadiados.Length - 1 'Asignar codigo SIN = sin codigo
                If PtosRadiados(K).Codigo = "" Then
                    PtosRadiados(K).Codigo = "SIN"
                End If
            Next


            'Escribir fichero xyzc
            Dim FichCC As IO.FileInfo
            ' Names come from the observations file minus its last four characters: obs.gsi gives
            ' obs_CC.txt and obs_SC.txt in the export folder.
            Dim RutaFichCC As String = PDConstantes.DirectorioExport.FullName & "\" & Fic.Name.Substring(0, Fic.Name.Length - 4) & "_CC.txt"
            FichCC = New IO.FileInfo(RutaFichCC)
            ' The writers open in append mode, so an old file is deleted first. Otherwise new
            ' lines would be added after its contents.
            If FichCC.Exists Then
                FichCC.Delete()
                FichCC.Refresh()
            End If
            EscritorCC = New IO.StreamWriter(RutaFichCC, True)
            EscritorCC.AutoFlush = True

            'Escribir fichero xyz
            Dim FichSC As IO.FileInfo
            Dim RutaFichSC As String = PDConstantes.DirectorioExport.FullName & "\" & Fic.Name.Substring(0, Fic.Name.Length - 4) & "_SC.txt"
            FichSC = New IO.FileInfo(RutaFichSC)
            If FichSC.Exists Then
                FichSC.Delete()
                FichSC.Refresh()
            End If
            EscritorSC = New IO.StreamWriter(RutaFichSC, True)
            EscritorSC.AutoFlush = True

            ' The chosen separator joins the fields. Coordinates are not formatted, so they keep
            ' the regional number format.
            Dim Sep As String = SeparadorFichero(SeparadorFicheros)

            ' Bases are written first, then radiated points, in the same order in both lists.
            For Each Punto As Puntos.PuntoGenerico In PtosBase
                EscritorCC.WriteLine(Punto.Nombre & Sep & Punto.Coordenadas.XYZ.x & Sep & Punto.Coordenadas.XYZ.y & Sep & Punto.Coordenadas.XYZ.z & Sep & Punto.Codigo)
                EscritorSC.WriteLine(Punto.Nombre & Sep & Punto.Coordenadas.XYZ.x & Sep & Punto.Coordenadas.XYZ.y & Sep & Punto.Coordenadas.XYZ.z)
            Next

            For Each Punto As Puntos.PuntoGenerico In PtosRadiados
                EscritorCC.WriteLine(Punto.Nombre & Sep & Punto.Coordenadas.XYZ.x & Sep & Punto.Coordenadas.XYZ.y & Sep & Punto.Coordenadas.XYZ.z & Sep & Punto.Codigo)
                EscritorSC.WriteLine(Punto.Nombre & Sep & Punto.Coordenadas.XYZ.x & Sep & Punto.Coordenadas.XYZ.y & Sep & Punto.Coordenadas.XYZ.z)
            Next

            ' Both writers are closed before the DXF step reads the _CC list, and Refresh updates
            ' FichCC's cached file details.
            EscritorCC.Close()
            EscritorCC = Nothing
            EscritorSC.Close()
            EscritorSC = Nothing
            FichCC.Refresh()

            'Convertir a dxf
            Dim FichDXF As IO.FileInfo
            ' The DXF name is taken from the _CC list: obs_CC.txt gives obs_CC.dxf. Any file of
            ' that name is removed first.
            Dim RutaFichDXF As String = PDConstantes.DirectorioExport.FullName & "\" & FichCC.Name.Substring(0, FichCC.Name.Length - 4) & ".dxf"
            FichDXF = New IO.FileInfo(RutaFichDXF)
            If FichDXF.Exists Then
                FichDXF.Delete()
                FichDXF.Refresh()
            End If
            ' The list is read back with the same separator it was written with.
            If Not Convertir_X_Y_Z_C_a_DXF(FichCC, SeparadorFicheros) Then Return False

            MsgBox("Se han creado los siguientes archivos : " & vbCrLf & FichCC.Name & vbCrLf & FichSC.Name & vbCrLf & FichDXF.Name)

            Return True

        Catch ex As Exception
            ' Closes whichever writers were opened before the failure, so the files are not left
            ' held open.
            If Not EscritorCC Is Nothing Then EscritorCC.Close()
            If Not EscritorSC Is Nothing Then EscritorSC.Close()
            MsgBox("Error en Trabajo_Completo " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reads measured points from a BAK file and asks for an ALL file. Asociar_BAK_ALL pairs the
    ''' two into PtosBase, and then _CC, _SC and _CC_Anexo lists and a DXF are written. It returns
    ''' False on cancel, failure or exception.
    ''' </summary>
    Private Function Trabajo_GPS_WALKER(ByRef Fichero As IO.FileInfo) As Boolean
        Dim EscritorCC, EscritorSC, EscritorAnexo As IO.StreamWriter

        Try

            Dim PtosBAK() As Puntos.PuntoWALKER
            ' Nothing is treated as an empty or badly formed BAK file.
            PtosBAK = Import.LeerPuntosBAK(Fichero)
            If PtosBAK Is Nothing Then
                MsgBox("El archivo .BAK no tiene puntos o no tiene el formato correcto.", MsgBoxStyle.Critical)
                Return False
            End If

            MsgBox("Selecciona el archivo ALL con el postproceso")
            OpenFileDialog1.Filter = "ALL (*.all)|*.all"
            OpenFileDialog1.InitialDirectory = PDConstantes.DirectorioImport.FullName
            OpenFileDialog1.Title = "Conversion de formatos"

            Dim Result As DialogResult = OpenFileDialog1.ShowDialog()
            If Result <> DialogResult.OK Then
                Return False
            End If

            Dim Fich As New IO.FileInfo(OpenFileDialog1.FileName)

            Dim PtosBase() As Puntos.PuntoWALKER
            ' The wait cursor is reset in both branches before any message box appears.
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' AndAlso checks PtosBase only after a successful association. A False result and a
            ' Nothing array both count as failure.
            If Asociar_BAK_ALL(PtosBAK, Fich, PtosBase) AndAlso Not PtosBase Is Nothing Then
                Windows.Forms.Cursor.Current = Cursors.Default
            Else
                Windows.Forms.Cursor.Current = Cursors.Default
                MsgBox("NO se ha realizado la asociacion correctamente. Quizás no haya puntos comunes o el formato sea incorrecto.", MsgBoxStyle.Critical)
                Return False
            End If

            ' Empty codes become SIN. Unlike Trabajo_Completo, no point here is coded TEC.
            For j As Integer = 0 To PtosBase.Length - 1 'Asignar codigo SIN = sin codigo
                If PtosBase(j).Pto.Codigo = "" Then
                    PtosBase(j).Pto.Codigo = "SIN"
                End If
            Next

            'Escribir fichero xyzc
            Dim RutaFichCC As String = PDConstantes.DirectorioExport.FullName & "\" & Fich.Name.Substring(0, Fich.Name.Length - 4) & "_CC.txt"
            ' Names come from the ALL file: post.all gives post_CC.txt, post_SC.txt,
            ' post_CC_Anexo.txt and later post_CC.dxf.
            Dim FichCC As New IO.FileInfo(RutaFichCC)
            If FichCC.Exists Then
                FichCC.Delete()
                FichCC.Refresh()
            End If
            ' Append mode again, which is why any existing file is deleted just above.
            EscritorCC = New IO.StreamWriter(RutaFichCC, True)
            EscritorCC.AutoFlush = True

            'Escribir fichero xyz
            Dim RutaFichSC As String = PDConstantes.DirectorioExport.FullName & "\" & Fich.Name.Substring(0, Fich.Name.Length - 4) & "_SC.txt"
            Dim FichSC As New IO.FileInfo(RutaFichSC)
            If FichSC.Exists Then
                FichSC.Delete()
                FichSC.Refresh()
            End If
            EscritorSC = New IO.StreamWriter(RutaFichSC, True)
            EscritorSC.AutoFlush = True

            'Escribir fichero Anexo
            Dim RutaFichAnexo As String = PDConstantes.DirectorioExport.FullName & "\" & Fich.Name.Substring(0, Fich.Name.Length - 4) & "_CC_Anexo.txt"
            Dim FichAnexo As New IO.FileInfo(RutaFichAnexo)
            If FichAnexo.Exists Then
                FichAnexo.Delete()
                FichAnexo.Refresh()
            End If
            EscritorAnexo = New IO.StreamWriter(RutaFichAnexo, True)
            EscritorAnexo.AutoFlush = True

            Dim Texto As String

            For Each Punto As Puntos.PuntoWALKER In PtosBase
                ' Fields here are always joined by commas, whatever separator is selected.
                ' Coordinates are rounded to three decimals, so 12.3456 is written as 12.346,
                ' always with "." whatever the regional settings.
                Texto = Punto.Pto.Nombre & "," & Punto.Pto.Coordenadas.XYZ.x.ToString("0.000", Globalization.CultureInfo.InvariantCulture) & "," & Punto.Pto.Coordenadas.XYZ.y.ToString("0.000", Globalization.CultureInfo.InvariantCulture) & "," & Punto.Pto.Coordenadas.XYZ.z.ToString("0.000", Globalization.CultureInfo.InvariantCulture)

                ' All three lines share the same coordinate text. _CC adds the code, _SC has none,
                ' and the annex adds the code and the point's Anexo value.
                EscritorCC.WriteLine(Texto & "," & Punto.Pto.Codigo)
                EscritorSC.WriteLine(Texto)
                EscritorAnexo.WriteLine(Texto & "," & Punto.Pto.Codigo & "," & Punto.Anexo)
            Next

            ' All writers are closed so the DXF step can read a complete _CC list.
            EscritorCC.Close()
            EscritorCC = Nothing
            EscritorSC.Close()
            EscritorSC = Nothing
            EscritorAnexo.Close()
            EscritorAnexo = Nothing

            FichCC.Refresh()

            'Convertir a dxf
            Dim RutaFichDXF As String = PDConstantes.DirectorioExport.FullName & "\" & FichCC.Name.Substring(0, FichCC.Name.Length - 4) & ".dxf"
            Dim FichDXF As New IO.FileInfo(RutaFichDXF)
            If FichDXF.Exists Then
                FichDXF.Delete()
                FichDXF.Refresh()
            End If
            ' The list was written with commas, so it is read back with commas.
            If Not Convertir_X_Y_Z_C_a_DXF(FichCC, Separadores.comas) Then Return False

            ' Lists the four files created in the export folder.
            MsgBox("Se han creado los siguientes archivos : " & vbCrLf & FichCC.Name & vbCrLf & FichSC.Name & vbCrLf & FichAnexo.Name & vbCrLf & FichDXF.Name)

            Return True

        Catch ex As Exception
            ' Closes any writers still open. The function then returns False.
            If Not EscritorCC Is Nothing Then EscritorCC.Close()
            If Not EscritorSC Is Nothing Then EscritorSC.Close()
            If Not EscritorAnexo Is Nothing Then EscritorAnexo.Close()
            MsgBox("Error en Trabajo_GPS_WALKER " & ex.Message)
        End Try

    End Function


End Class
End Namespace
