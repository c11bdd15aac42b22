' Converts survey point files between formats and reports each outcome in a message box. The
' conversions are GSI lines to coordinate arrays or delimited text, delimited text to GSI or DXF,
' DXF POINT entities to GSI, GSI shots to RW5-style records, and BAK records matched by date and
' time against a second listing. Each converter that writes a file takes the input name minus its
' last four characters, puts it in PDConstantes.DirectorioExport and asks before replacing an
' existing file. Private helpers parse GSI words and lines, one DXF POINT group, and dates and
' times as integers. LeerPuntosBAK must run first to supply the ordered list that Asociar_BAK_ALL
' walks, and Option Compare Text makes string tests with =, <> and Select Case ignore case.
Option Compare Text

Imports Dorsario.PocketData.Enumeraciones.ImportExport
Imports Dorsario.PocketData.Colecciones.Dibujo
Imports Dorsario.PocketData.Enumeraciones.Import_Export
Imports Dorsario.PocketData.InicioLib
Imports Dorsario.PocketData.Estructuras.Puntos
Imports Dorsario.PocketData.Seleccion
Imports Dorsario.PocketData.Estructuras.Observaciones
Imports Dorsario.PocketData.ClasesShared.Varios

Namespace PC
''' <summary>
''' Holds no fields: every member is Shared, so each conversion keeps its state in locals, and calls
''' affect one another only through the files they write and the arrays passed ByRef.
''' </summary>
Public Class Import
    ''' <summary>
    ''' Reads a GSI file line by line and appends each line with complete 81/82/83 coordinates to
    ''' PuntosConvertidos, which is grown, not cleared, so entries already there stay in front. With
    ''' Codigos, 41 lines supply codes that attach to the points before or after them, chosen by a
    ''' prompt; without it they are ignored. When GrabarEnArchivo is set, the collected points are
    ''' also written as delimited text. Returns False after any reported error or a refused
    ''' overwrite, True otherwise.
    ''' </summary>
    Public Shared Function Convertir_GSI_a_X_Y_Z(ByRef Fichero As IO.FileInfo, ByVal Codigos As Boolean, ByRef PuntosConvertidos() As PuntoGenerico, ByVal GrabarEnArchivo As Boolean, ByVal Separador As Separadores) As Boolean
        Try
            ' The Char from SeparadorFichero widens to a String here so it can be concatenated
            ' between output fields.
            Dim Sepa As String = SeparadorFichero(Separador)
            If GrabarEnArchivo Then
                ' The output keeps the input's base name: the last four characters are dropped and
                ' ".txt" added, so "obra.gsi" becomes "obra.txt" in the export folder. When
                ' writing, a name shorter than four characters makes Substring throw, and the
                ' outer Catch reports a failed conversion.
                Dim FicheroXYZ As String = PDConstantes.DirectorioExport.FullName & "\" & Fichero.Name.Substring(0, Fichero.Name.Length - 4) & ".txt"
                Dim FicheroINFO As New IO.FileInfo(FicheroXYZ)
                If FicheroINFO.Exists Then
                    If MsgBox("El archivo de salida " & FicheroXYZ & " ya existe. ¿Quieres sobrescribirlo?", MsgBoxStyle.YesNo, "Aviso") <> MsgBoxResult.Yes Then Return False
                    ' The old file has to go because the writer below opens in append mode;
                    ' Refresh brings the cached Exists state in line with the disk.
                    FicheroINFO.Delete()
                    FicheroINFO.Refresh()
                End If
            End If
            Dim RespuestaMetodoCodigos As MsgBoxResult
            Dim RespuestaDesconocido As MsgBoxResult
            ' Without an output file no prompts are shown: codes are taken as written before their
            ' points (GRAB ANTES) and unknown codes are not filled. When writing without Codigos,
            ' both answers keep their default, which matches neither Yes nor No, and they are read
            ' only under Codigos.
            If Not GrabarEnArchivo Then
                RespuestaMetodoCodigos = MsgBoxResult.Yes
                RespuestaDesconocido = MsgBoxResult.No
            Else
                If Codigos Then
                    RespuestaMetodoCodigos = MsgBox("¿El método de los códigos es GRAB ANTES?", MsgBoxStyle.YesNo, "Aviso")
                    RespuestaDesconocido = MsgBox("¿Rellenar codigos desconocidos?", MsgBoxStyle.YesNo, "Aviso")
                End If
            End If
            ' UltimoValido carries the previous line's NuevoTipo (0 other, 1 coordinates, 2 code
            ' line), so a code line can tell whether it directly follows a point. Valido is the
            ' index of the last stored point.
            Dim UltimoValido As Integer = 0
            Dim Valido As Integer = 0
            Dim Lector As New IO.StreamReader(Fichero.FullName, System.Text.Encoding.Default)
            Dim FicheroSalida As IO.StreamWriter
            Dim FicheroSalidaInfo As IO.FileInfo
            If GrabarEnArchivo Then
                Dim FicheroXYZ As String = PDConstantes.DirectorioExport.FullName & "\" & Fichero.Name.Substring(0, Fichero.Name.Length - 4) & ".txt"
                FicheroSalidaInfo = New IO.FileInfo(FicheroXYZ)
                ' The writer opens in append mode on a path that was just deleted if it existed,
                ' so the output starts empty, and AutoFlush pushes each line to disk as it is
                ' written. FicheroSalidaInfo is assigned only here and is read later only under
                ' the same GrabarEnArchivo test.
                FicheroSalida = New IO.StreamWriter(FicheroSalidaInfo.FullName, True)
                FicheroSalida.AutoFlush = True
            End If
            Dim Linea As String
            Dim strCodigo As String = "" 'Ja que això a l'original no es guarda pq estigui en una linia anterior (es el canvi de codi)
            ' strMem holds the line's code only when that line was a 41 line, and any other line
            ' clears it, so it means "the previous line was a code line with this code".
            Dim strMem As String = ""
            ' strMemAnterior holds the code of the most recent 41 line, even an empty one, and
            ' point lines never clear it. Under GRAB ANTES this is how one code carries over to
            ' every following point until the next 41 line.
            Dim strMemAnterior As String = ""
            Dim puntoGSI As PuntoGenerico
            Dim NuevoTipo As Integer
            Dim PuntoValido As Boolean
            Dim Datos As String()
            Dim I As Integer

            Try
                ' Peek returns -1 at end of stream, so the loop consumes the whole file, one line
                ' per pass.
                While Lector.Peek <> -1
                    NuevoTipo = 0
                    Linea = Lector.ReadLine()
                    ' A leading '*' is dropped so the first word starts with its two-digit index;
                    ' the length test leaves a lone '*' alone.
                    If (Linea.Length > 1) AndAlso (Linea.Substring(0, 1) = "*") Then Linea = Linea.Substring(1, (Linea.Length - 1))
                    ' Words are split on single spaces; runs of spaces produce empty entries,
                    ' which the word loop skips.
                    Datos = Linea.Split(" "c)

                    ' strCodigo is reset on every line, so only a 41 line can carry a code into
                    ' the memories below.
                    strCodigo = ""
                    ' Code lines are those longer than five characters that begin with "41". Their
                    ' code is the text after '+' in the first word with leading zeros removed, so
                    ' "410001+000000000000MURO" gives "MURO". With no '+', more than one '+', or
                    ' an all-zero value, strCodigo stays empty.
                    If (Linea.Length > 5) AndAlso (Linea.Substring(0, 2) = "41") Then
                        'Línia de ocupación o referencia
                        NuevoTipo = 2
                        Dim Datos2() As String = Datos(0).Split("+"c)
                        If Datos2.Length = 2 Then
                            For I = 0 To Datos2(1).Length - 1
                                If Datos2(1).Substring(I, 1) <> "0" Then
                                    strCodigo = Datos2(1).Substring(I, Datos2(1).Length - I)
                                    Exit For
                                End If
                            Next
                        End If
                    End If


                    ' Each coordinate starts at -999 and the name at "0". A line lacking an 11
                    ' word therefore keeps the name "0", and a missing axis keeps -999;
                    ' EstaCompleto decides whether the point counts as complete.
                    puntoGSI = New PuntoGenerico(-999, -999, -999)
                    puntoGSI.Nombre = "0"
                    ' Every word is split at its sign into an index and a value. Only indexes 11,
                    ' 81, 82 and 83 are used, and any other index, such as a 41 word, is passed
                    ' over.
                    For Each strCodigoInternoGSI As String In Datos
                        If Not strCodigoInternoGSI.Trim = "" Then
                            Dim Dat() As String
                            Dim Positivo As Boolean
                            ' A word containing '+' is treated as positive and split there;
                            ' otherwise it is split on '-' and marked negative. A word with
                            ' neither sign, or with more than one of the chosen sign, gives other
                            ' than two parts and fails the next test.
                            If strCodigoInternoGSI.LastIndexOf("+"c) > -1 Then
                                Dat = strCodigoInternoGSI.Split("+"c)
                                Positivo = True
                            Else
                                Dat = strCodigoInternoGSI.Split("-"c)
                                Positivo = False
                            End If
                            ' The index part must be longer than two characters, so a bare
                            ' two-digit index is not read.
                            If (Dat.Length = 2) AndAlso (Dat(0).Length > 2) Then
                                Dim Tipo As String = Dat(0).Substring(0, 2)
                                If Tipo = "11" Then 'Nombre
                                    ' Leading zeros are removed from the name, so
                                    ' "0000000000000012" becomes "12". A name made only of zeros
                                    ' finds no non-zero character and stays as read.
                                    puntoGSI.Nombre = Dat(1).Trim
                                    For I = 0 To puntoGSI.Nombre.Length - 1
                                        If puntoGSI.Nombre.Substring(I, 1) <> "0" Then
                                            puntoGSI.Nombre = puntoGSI.Nombre.Substring(I, puntoGSI.Nombre.Length - I)
                                            Exit For
                                        End If
                                    Next
                                ElseIf Tipo = "81" Then 'X
                                    ' Values are stored in thousandths: "81..00+0000000000123456"
                                    ' gives 123456 / 1000 = 123.456, and the '-' form gives
                                    ' -123.456. The sign is applied after parsing because the
                                    ' split removed it from the value.
                                    puntoGSI.Coordenadas.XYZ.x = ClasesShared.Varios.DoublePD_Parse(Dat(1)) / 1000
                                    If Not Positivo Then puntoGSI.Coordenadas.XYZ.x = -puntoGSI.Coordenadas.XYZ.x
                                ElseIf Tipo = "82" Then 'Y
                                    puntoGSI.Coordenadas.XYZ.y = ClasesShared.Varios.DoublePD_Parse(Dat(1)) / 1000
                                    If Not Positivo Then puntoGSI.Coordenadas.XYZ.y = -puntoGSI.Coordenadas.XYZ.y
                                ElseIf Tipo = "83" Then 'Z
                                    puntoGSI.Coordenadas.XYZ.z = ClasesShared.Varios.DoublePD_Parse(Dat(1)) / 1000
                                    If Not Positivo Then puntoGSI.Coordenadas.XYZ.z = -puntoGSI.Coordenadas.XYZ.z
                                End If
                            End If
                        End If

                    Next

                    ' NuevoTipo becomes 1 whenever EstaCompleto() is true, replacing the 2 set for a 41
                    ' line.
                    If puntoGSI.Coordenadas.EstaCompleto() Then NuevoTipo = 1

                    ' Each line starts out as not to be stored; only the checks below can change
                    ' that.
                    PuntoValido = False

                    'Comprovacio
                    If Codigos Then
                        ' With codes, a complete coordinate line (1) is always stored, and how it
                        ' gets its code depends on the GRAB ANTES answer. A 41 line (2) is never
                        ' stored but may hand its code to the point just before it, and other
                        ' lines do nothing here.
                        Select Case NuevoTipo
                            Case 1
                                PuntoValido = True
                                ' GRAB ANTES: the point takes the code of the latest 41 line.
                                ' After "41...+...MURO", every following point gets "MURO" until
                                ' another 41 line appears, because point lines clear strMem but
                                ' not strMemAnterior.
                                If RespuestaMetodoCodigos = MsgBoxResult.Yes Then
                                    puntoGSI.Codigo = strMemAnterior
                                    ' If the latest code is empty and filling was requested,
                                    ' strMem is tried instead.
                                    If (strMemAnterior = "") Then
                                        If (RespuestaDesconocido = MsgBoxResult.Yes) AndAlso (strMem <> "") Then
                                            puntoGSI.Codigo = strMem
                                        End If
                                    End If
                                Else
                                    ' Code written after the point: at the next point line, the
                                    ' previously stored point receives strMem if it still has no
                                    ' code and filling was requested. The Nothing test keeps the
                                    ' first point of the file from reading an element of a Nothing
                                    ' array.
                                    If (RespuestaDesconocido = MsgBoxResult.Yes) AndAlso Not (PuntosConvertidos Is Nothing) AndAlso (PuntosConvertidos(PuntosConvertidos.Length - 1).Codigo = "") Then
                                        PuntosConvertidos(PuntosConvertidos.Length - 1).Codigo = strMem
                                    End If
                                End If
                            Case 2
                                PuntoValido = False
                                If Not PuntosConvertidos Is Nothing Then
                                    ' Valido indexes the last stored point. Under the code-after
                                    ' method, that point takes this line's code only when the
                                    ' previous line was a coordinate line: for point P followed by
                                    ' "41...+...ARBOL", P.Codigo becomes "ARBOL". A second 41 line
                                    ' in a row changes nothing here.
                                    Valido = PuntosConvertidos.Length - 1
                                    If RespuestaMetodoCodigos = MsgBoxResult.No Then
                                        If UltimoValido = 1 Then PuntosConvertidos(Valido).Codigo = strCodigo
                                    End If
                                End If
                            Case Else
                        End Select
                    Else
                        ' Without codes, every complete coordinate line is kept and 41 lines are
                        ' ignored.
                        If NuevoTipo = 1 Then PuntoValido = True
                    End If

                    ' The completeness check repeats the one that set NuevoTipo, so only full
                    ' points are appended. The array grows by one slot per point, and the new
                    ' point goes last.
                    If (PuntoValido) AndAlso (NuevoTipo = 1) AndAlso (puntoGSI.Coordenadas.EstaCompleto()) Then
                        If PuntosConvertidos Is Nothing Then
                            ReDim PuntosConvertidos(0)
                        Else
                            ReDim Preserve PuntosConvertidos(PuntosConvertidos.Length)
                        End If
                        PuntosConvertidos(PuntosConvertidos.Length - 1) = puntoGSI
                    End If
                    ' The memories are updated only after the point is handled, so a code line
                    ' affects later lines only: a 41 line sets both memories, and any other line
                    ' clears strMem.
                    Select Case NuevoTipo
                        Case 2
                            strMem = strCodigo
                            strMemAnterior = strCodigo
                        Case Else
                            strMem = ""
                    End Select
                    ' Kept for the next line's Case 2 test.
                    UltimoValido = NuevoTipo
                End While

                ' Points are written only after the whole file has been read, because the
                ' code-after method can still change the code of the last stored point. Fields are
                ' joined by the chosen separator with three decimals, whose decimal mark follows
                ' the current culture; the code is added as a fifth field only with Codigos.
                If GrabarEnArchivo Then
                    For Each Punto As PuntoGenerico In PuntosConvertidos
                        If Codigos Then
                            FicheroSalida.WriteLine(Punto.Nombre.Trim & Sepa & Punto.Coordenadas.XYZ.x.ToString("0.000") & Sepa & Punto.Coordenadas.XYZ.y.ToString("0.000") & Sepa & Punto.Coordenadas.XYZ.z.ToString("0.000") & Sepa & Punto.Codigo)
                        Else
                            FicheroSalida.WriteLine(Punto.Nombre.Trim & Sepa & Punto.Coordenadas.XYZ.x.ToString("0.000") & Sepa & Punto.Coordenadas.XYZ.y.ToString("0.000") & Sepa & Punto.Coordenadas.XYZ.z.ToString("0.000"))
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Linea holds the line being parsed, so the message shows where reading stopped.
                ' The Finally below still runs on this Return and closes both streams.
                MsgBox("Error en la linea " & Linea & ex.Message)
                Return False
            Finally
                Lector.Close()
                ' The writer exists only when GrabarEnArchivo is set, so it is closed only then.
                If GrabarEnArchivo Then
                    FicheroSalida.Close()
                End If
            End Try

            ' Reached only when the inner Try finished without error.
            If GrabarEnArchivo Then MsgBox("Conversion correcta en " & FicheroSalidaInfo.FullName)
            Return True
        Catch ex As Exception
            MsgBox("Error en Convertir_GSI_a_X_Y_Z " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Turns a delimited text file of name, X, Y, Z and an optional code into a GSI file of the
    ''' same base name in the export folder. Each row with at least four fields becomes one line,
    ''' numbered from 1, and the code field is not written. The output mirrors the 81/82/83 reading
    ''' in Convertir_GSI_a_X_Y_Z: coordinates are multiplied by 1000 and written as a sign plus
    ''' sixteen digits.
    ''' </summary>
    Public Shared Function Convertir_X_Y_Z_a_GSI(ByRef Fichero As IO.FileInfo, ByVal Separador As Separadores) As Boolean
        Try
            Dim Sepa As Char = SeparadorFichero(Separador)
            ' As in the other converters, the last four characters of the input name are replaced,
            ' here by ".gsi".
            Dim FicheroGSI As String = PDConstantes.DirectorioExport.FullName & "\" & Fichero.Name.Substring(0, Fichero.Name.Length - 4) & ".gsi"
            Dim FicheroINFO As New IO.FileInfo(FicheroGSI)
            If FicheroINFO.Exists Then
                If MsgBox("El archivo de salida " & FicheroGSI & " ya existe. ¿Quieres sobrescribirlo?", MsgBoxStyle.YesNo, "Aviso") <> MsgBoxResult.Yes Then Return False
                ' Deleted first because the writer below opens in append mode.
                FicheroINFO.Delete()
                FicheroINFO.Refresh()
            End If
            Dim Lector As New IO.StreamReader(Fichero.FullName, System.Text.Encoding.Default)
            Dim FicheroSalida As IO.StreamWriter
            FicheroSalida = New IO.StreamWriter(FicheroINFO.FullName, True)
            FicheroSalida.AutoFlush = True
            Dim Linea As String
            Dim intContadorPtos As Integer = 1
            Dim Pto As PuntoDoubleSimple
            Dim Datos As String()
            Dim SignoX As String
            Dim SignoY As String
            Dim SignoZ As String

            Try
                While Lector.Peek <> -1
                    Linea = Lector.ReadLine
                    Datos = Linea.Split(Sepa) 'Name + N + E + H + C (5 datos)
                    ' Rows with fewer than four fields, such as blank lines, are skipped without a
                    ' message and take no number.
                    If Datos.Length >= 4 Then
                        Datos(0) = Datos(0).Trim
                        ' The name is fitted to sixteen characters. Longer names are cut to their
                        ' first sixteen; shorter ones get one leading zero per missing character,
                        ' so "P12" becomes "0000000000000P12".
                        If Datos(0).Length > 16 Then Datos(0) = Datos(0).Substring(0, 16)
                        If Datos(0).Length < 16 Then
                            For I As Integer = 1 To 16 - Datos(0).Length
                                Datos(0) = "0" & Datos(0)
                            Next
                        End If
                        ' Fields 1, 2 and 3 go to x, y and z, scaled to thousandths: a value of
                        ' 12.3456 becomes 12345.6, which the sixteen-digit integer format below
                        ' rounds to 12346.
                        Pto = New PuntoDoubleSimple(DoublePD_Parse(Datos(1)) * 1000, DoublePD_Parse(Datos(2)) * 1000, DoublePD_Parse(Datos(3)) * 1000)

                        SignoX = "+"
                        SignoY = "+"
                        SignoZ = "+"
                        ' The sign is kept apart because the value is written as its absolute
                        ' amount padded to sixteen digits, matching the sign split done when GSI
                        ' words are read back above.
                        If Pto.x < 0 Then SignoX = "-"
                        If Pto.y < 0 Then SignoY = "-"
                        If Pto.z < 0 Then SignoZ = "-"
                        ' Each line is "*11", the counter in at least four digits, '+', the padded
                        ' name, a fixed 71 word, then the 81, 82 and 83 words and a trailing
                        ' space. Point 1 named "P12" at x = 10.5 gives "*110001+0000000000000P12"
                        ' followed by " 81..00+0000000000010500" for x. Past 9999 the counter
                        ' simply grows wider.
                        FicheroSalida.WriteLine("*11" & intContadorPtos.ToString("0000") & "+" & Datos(0) & " 71....+0000000000000000 81..00" & SignoX & Math.Abs(Pto.x).ToString("0000000000000000") & " 82..00" & SignoY & Math.Abs(Pto.y).ToString("0000000000000000") & " 83..00" & SignoZ & Math.Abs(Pto.z).ToString("0000000000000000") & " ")
                        ' Only written rows are counted, so the numbering has no gaps.
                        intContadorPtos += 1
                    End If


                End While
            Catch ex As Exception
                ' The Finally below closes both streams even though this returns early.
                MsgBox("Error en la linea " & Linea & ex.Message)
                Return False
            Finally
                Lector.Close()
                FicheroSalida.Close()
            End Try

            MsgBox("Conversion correcta en " & FicheroINFO.FullName)
            Return True
        Catch ex As Exception
            MsgBox("Error en Convertir_X_Y_Z_a_GSI " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes each text line with at least four fields (name, x, y, z and an optional code) to an
    ''' ASCII DXF of the same base name in the export folder: a POINT on the layer named by its
    ''' code, layer 0 when it has none, and a TEXT with its name at the point. Numbers use "."
    ''' whatever the regional settings, so that Convertir_DXF_a_GSI reads the file back.
    ''' </summary>
    Public Shared Function Convertir_X_Y_Z_C_a_DXF(ByRef Fichero As IO.FileInfo, ByVal Separador As Separadores) As Boolean
        Try
            Dim Sepa As Char = SeparadorFichero(Separador)
            ' Output name: the last four characters of the input name are replaced by ".dxf".
            Dim FicheroDXF As String = PDConstantes.DirectorioExport.FullName & "\" & Fichero.Name.Substring(0, Fichero.Name.Length - 4) & ".dxf"
            Dim FicheroINFO As New IO.FileInfo(FicheroDXF)
            If FicheroINFO.Exists Then
                If MsgBox("El archivo de salida " & FicheroDXF & " ya existe. ¿Quieres sobrescribirlo?", MsgBoxStyle.YesNo, "Aviso") <> MsgBoxResult.Yes Then Return False
                ' Removed first because the writer below appends.
                FicheroINFO.Delete()
                FicheroINFO.Refresh()
            End If
            Dim Lector As New IO.StreamReader(Fichero.FullName, System.Text.Encoding.Default)
            Dim FicheroSalida As New IO.StreamWriter(FicheroINFO.FullName, True)
            FicheroSalida.AutoFlush = True
            ' CRLF is set explicitly so that every group code and value written below sits on its
            ' own line, which is how LeerPunto reads pairs back.
            FicheroSalida.NewLine = vbCrLf
            Dim Linea As String
            Dim Datos As String()
            Dim Capa, X, Y, Z As String

            Try
                ' Only an ENTITIES section is written, with no header or tables. Group codes are
                ' right-aligned to three characters ("  0", " 10") because Convertir_DXF_a_GSI and
                ' LeerPunto compare whole lines with exactly this padding.
                FicheroSalida.WriteLine(String.Join(vbCrLf, New String() {"  0", "SECTION", "  2", "ENTITIES"}))
                While Lector.Peek <> -1
                    Linea = Lector.ReadLine
                    Datos = Linea.Split(Sepa) 'Name + X + Y + Z + C
                    If Datos.Length >= 4 Then
                        Capa = "0"
                        ' A fifth field that is present and not blank becomes the layer; otherwise
                        ' layer "0" is used.
                        If (Datos.Length > 4) AndAlso (Datos(4).Trim <> "") Then Capa = Datos(4).Trim
                        ' Each coordinate is parsed and turned back into text once, then used for
                        ' both the POINT and the TEXT entity.
                        X = DoublePD_Parse(Datos(1)).ToString(Globalization.CultureInfo.InvariantCulture)
                        Y = DoublePD_Parse(Datos(2)).ToString(Globalization.CultureInfo.InvariantCulture)
                        Z = DoublePD_Parse(Datos(3)).ToString(Globalization.CultureInfo.InvariantCulture)
                        ' Each row becomes two entities sharing a layer and position: a POINT with
                        ' groups 10, 20 and 30, and a TEXT that adds height 40 = 1.0 and the
                        ' trimmed name in group 1.
                        FicheroSalida.WriteLine(String.Join(vbCrLf, New String() {"  0", "POINT", "  8", Capa, " 10", X, " 20", Y, " 30", Z, "  0", "TEXT", "  8", Capa, " 10", X, " 20", Y, " 30", Z, " 40", "1.0", "  1", Datos(0).Trim}))
                    End If
                End While
                ' The section and file are closed only after every row; if an exception occurs
                ' first, the partial file stays on disk without these lines.
                FicheroSalida.WriteLine(String.Join(vbCrLf, New String() {"  0", "ENDSEC", "  0", "EOF"}))
            Catch ex As Exception
                MsgBox("Error en la linea " & Linea & ex.Message)
                Return False
            Finally
                Lector.Close()
                FicheroSalida.Close()
            End Try

            MsgBox("Conversion correcta en " & FicheroINFO.FullName)
            Return True
        Catch ex As Exception
            MsgBox("Error en Convertir_X_Y_Z_C_a_DXF " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Reads the POINT entities of a DXF's ENTITIES section and writes each one, in the order read,
    ''' as a GSI line numbered from 1 to a ".gsi" file of the same base name in the export folder.
    ''' Reading goes in stages on one reader: find SECTION, then ENTITIES, then hand each POINT to
    ''' LeerPunto until ENDSEC. If any stage fails, a message is shown and False is returned, and
    ''' the output file may already exist, empty.
    ''' </summary>
    Public Shared Function Convertir_DXF_a_GSI(ByRef Fichero As IO.FileInfo) As Boolean
        Try

            Dim FicheroGSI As String = PDConstantes.DirectorioExport.FullName & "\" & Fichero.Name.Substring(0, Fichero.Name.Length - 4) & ".gsi"
            Dim FicheroINFO As New IO.FileInfo(FicheroGSI)
            If FicheroINFO.Exists Then
                If MsgBox("El archivo de salida " & FicheroGSI & " ya existe. ¿Quieres sobrescribirlo?", MsgBoxStyle.YesNo, "Aviso") <> MsgBoxResult.Yes Then Return False
                FicheroINFO.Delete()
                FicheroINFO.Refresh()
            End If

            Dim intContadorPtos As Integer = 1
            Dim Lector As New IO.StreamReader(Fichero.FullName, System.Text.Encoding.Default)
            Dim FicheroSalida As IO.StreamWriter
            FicheroSalida = New IO.StreamWriter(FicheroINFO.FullName, True)
            FicheroSalida.AutoFlush = True

            Dim Linea As String
            Dim Seleccion As New Elementos
            Dim Capas As New Capas
            Dim EnEntities As Boolean = False
            Try
                While Lector.Peek <> -1
                    Linea = Lector.ReadLine
                    ' Lines are compared whole, so keywords and codes need exactly the spacing
                    ' that Convertir_X_Y_Z_C_a_DXF writes, though case is ignored. Only the first
                    ' SECTION is examined, and the line after it must be "  2".
                    If Linea = "SECTION" Then
                        If Lector.ReadLine <> "  2" Then
                            MsgBox("Error: se esperaba la cadena '  2' despues de 'SECTION'")
                            Return False
                        End If
                        EnEntities = True
                        Exit While
                    End If
                End While

                If Not EnEntities Then
                    MsgBox("Error : no se ha leido SECTION. DXF erroneo")
                    Return False
                End If

                ' The ENTITIES search resumes from the current position, so it passes over any
                ' earlier section content before finding that line.
                EnEntities = False
                While Lector.Peek <> -1
                    Linea = Lector.ReadLine
                    If Linea = "ENTITIES" Then
                        EnEntities = True
                        Exit While
                    End If
                End While

                If Not EnEntities Then
                    MsgBox("Error : no se ha leido ENTITIES. DXF erroneo o vacio")
                    Return False
                End If

                ' LeerPunto consumes the POINT group up to and including its closing "  0", so the
                ' next line read here is the next entity's name or ENDSEC. Lines of other entities
                ' are read and passed over one at a time.
                While Lector.Peek <> -1
                    Linea = Lector.ReadLine
                    Select Case Linea
                        Case "ENDSEC"
                            Exit While
                        Case "POINT"
                            If Not LeerPunto(Lector, Seleccion, Capas) Then Return False
                    End Select
                End While

                ' When TieneElementos() is false the conversion fails before any line is written.
                If Not Seleccion.TieneElementos() Then
                    MsgBox("El DXF no tiene puntos")
                    Return False
                End If

                Dim SignoX As String
                Dim SignoY As String
                Dim SignoZ As String
                ' Each point is written with its sequence number as both word index and name, the
                ' first as "*110001+0000000000000001". The 81, 82 and 83 words follow in
                ' thousandths with a separate sign; unlike Convertir_X_Y_Z_a_GSI, no 71 word or
                ' trailing space is added.
                For Each Punto As Dorsario.PocketData.Datos.Elementos.Punto In Seleccion.Puntos
                    SignoX = "+"
                    SignoY = "+"
                    SignoZ = "+"
                    If Punto.Datos.Coordenadas.XYZ.x < 0 Then SignoX = "-"
                    If Punto.Datos.Coordenadas.XYZ.y < 0 Then SignoY = "-"
                    If Punto.Datos.Coordenadas.XYZ.z < 0 Then SignoZ = "-"
                    FicheroSalida.WriteLine("*11" & intContadorPtos.ToString("0000") & "+" & intContadorPtos.ToString("0000000000000000") & " 81..00" & SignoX & Math.Abs(Punto.Datos.Coordenadas.XYZ.x * 1000).ToString("0000000000000000") & " 82..00" & SignoY & Math.Abs(Punto.Datos.Coordenadas.XYZ.y * 1000).ToString("0000000000000000") & " 83..00" & SignoZ & Math.Abs(Punto.Datos.Coordenadas.XYZ.z * 1000).ToString("0000000000000000"))
                    intContadorPtos += 1
                Next

            Catch ex As Exception
                MsgBox("Error " & ex.Message)
                Return False
            Finally
                Lector.Close()
                FicheroSalida.Close()
            End Try
            MsgBox("Conversion correcta en " & FicheroINFO.FullName)
            Return True
        Catch ex As Exception
            MsgBox("Error en Convertir_DXF_a_GSI " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads one DXF POINT group from the current reader position up to a "  0" line, filling x, y
    ''' and z from groups 10, 20 and 30. A second 10 or 20 in the group is reported and makes the
    ''' function return False once the group is read, which stops the whole conversion. The point is
    ''' added to Elementos.Puntos only when no non-zero 67 value was seen and EstaCompleto accepts
    ''' it; otherwise it is dropped and True is still returned.
    ''' </summary>
    Private Shared Function LeerPunto(ByRef Leer As System.IO.StreamReader, ByRef Elementos As Elementos, ByRef Capas As Capas) As Boolean
        Try
            Dim Linea As String
            Dim Punto As New Dorsario.PocketData.Estructuras.Elementos.Punto(Dorsario.PocketData.Estructuras.Elementos.Punto.TipoInicializacion.Vacio)
            Dim HayError As Boolean = False
            Dim ZeroPaper As Boolean = True
            While Leer.Peek <> -1
                Linea = Leer.ReadLine
                Select Case Linea
                    ' The "  0" that ends the group is consumed here; the entity name after it is
                    ' left for the caller.
                    Case "  0"
                        Exit While
                    ' Group codes without a case here, including 8, read no value line, so the
                    ' value that follows is itself tested against the cases on the next pass.
                    Case "  8" 'Capa

                    Case " 10" 'Cordenada X
                        ' A value other than -999 already in x is taken to mean this group has set
                        ' X before.
                        If Punto.XYZ.x <> -999 Then
                            MsgBox("Error en un grupo POINT : dos coordenadas X (' 10')")
                            HayError = True
                        End If
                        Punto.XYZ.x = DoublePD_Parse(Leer.ReadLine)
                    Case " 20" 'Cordenada Y
                        If Punto.XYZ.y <> -999 Then
                            MsgBox("Error en un grupo POINT : dos coordenadas Y (' 20')")
                            HayError = True
                        End If
                        Punto.XYZ.y = DoublePD_Parse(Leer.ReadLine)
                    Case " 30" 'Cordenada Z
                        ' Z has no repeat check; a later 30 overwrites the earlier value.
                        Punto.XYZ.z = DoublePD_Parse(Leer.ReadLine)
                    Case " 67" 'Espacio papel
                        ' A non-zero 67 value marks the point as being in paper space, and it will
                        ' not be added.
                        If DoublePD_Parse(Leer.ReadLine) <> 0 Then ZeroPaper = False
                End Select

            End While
            If HayError Then Return False
            ' With And, both conditions are evaluated; an incomplete or paper-space point is
            ' dropped without a message.
            If ZeroPaper And Punto.EstaCompleto() Then Elementos.Puntos.Add(New Dorsario.PocketData.Datos.Elementos.Punto(Punto, 0))

            Return True
        Catch ex As Exception
            MsgBox("Error en LeerPunto " & ex.Message)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Reads GSI observation lines through SacaObsGSI and appends one PuntoGenerico per complete
    ''' shot line to PuntosCalculados, which keeps any points it already holds. Each point gets the
    ''' code of the code line just before it. If there is none, it gets the last non-empty code when
    ''' the user chose to fill unknown codes, or "SIN" otherwise. No file is written, and the
    ''' closing message names the input file.
    ''' </summary>
    Public Shared Function Convertir_GSI_a_XYZ_2(ByRef Fichero As IO.FileInfo, ByRef PuntosCalculados() As PuntoGenerico) As Boolean
        Try
            ' Both memories start at "SIN", so a shot before any code line gets "SIN" whatever the
            ' fill answer.
            Dim strMem As String = "SIN"
            Dim strMemAnterior As String = "SIN"
            Dim RespuestaDesconocido As MsgBoxResult = MsgBox("¿Rellenar codigos desconocidos?", MsgBoxStyle.YesNo, "Aviso")
            Dim Lector As New IO.StreamReader(Fichero.FullName, System.Text.Encoding.Default)
            Dim LineaOriginal As String
            Dim Linea As ObsGSI
            Try
                While Lector.Peek <> -1
                    LineaOriginal = Lector.ReadLine()
                    Linea = SacaObsGSI(LineaOriginal)
                    Select Case Linea.Tipo
                        Case TipoLineaObsGSI.RE
                            ' After a 41.RE line, lines are read and dropped up to and including
                            ' the next complete shot line, or to the end of the file, so that shot
                            ' is not stored.
                            Dim LineaSiguiente = Lector.ReadLine()
                            Dim Linea2 As ObsGSI = SacaObsGSI(LineaSiguiente)
                            ' At end of file ReadLine returns Nothing, which SacaObsGSI accepts
                            ' and which ends this loop.
                            While (LineaSiguiente IsNot Nothing) AndAlso (Linea2.Tipo <> TipoLineaObsGSI.RW5)
                                LineaSiguiente = Lector.ReadLine()
                                Linea2 = SacaObsGSI(LineaSiguiente)
                            End While
                        Case TipoLineaObsGSI.RW5
                            Linea.Codigo = strMem
                            ' The array grows by one slot per shot, and the new last slot is then
                            ' filled.
                            If PuntosCalculados Is Nothing Then
                                ReDim PuntosCalculados(0)
                            Else
                                ReDim Preserve PuntosCalculados(PuntosCalculados.Length)
                            End If
                            ' After a code line "MURO" and shots A and B, A takes "MURO" from
                            ' strMem. strMem is then empty, so B takes "MURO" from strMemAnterior
                            ' if filling was chosen, or "SIN" otherwise.
                            If strMem = "" Then
                                If RespuestaDesconocido = MsgBoxResult.Yes Then
                                    PuntosCalculados(PuntosCalculados.Length - 1).Codigo = strMemAnterior
                                Else
                                    PuntosCalculados(PuntosCalculados.Length - 1).Codigo = "SIN"
                                End If
                            Else
                                PuntosCalculados(PuntosCalculados.Length - 1).Codigo = strMem
                            End If
                            PuntosCalculados(PuntosCalculados.Length - 1).Nombre = Linea.Nombre
                            PuntosCalculados(PuntosCalculados.Length - 1).Coordenadas = Linea.XYZ
                            ' Cleared so that a code line applies to one shot only.
                            strMem = ""
                        Case TipoLineaObsGSI.Codigo
                            ' An empty code clears strMem but leaves strMemAnterior holding the
                            ' last non-empty code.
                            strMem = Linea.Codigo
                            If strMem <> "" Then strMemAnterior = strMem
                        Case Else
                            ' Every other non-empty line, including station (RW1) lines and shots
                            ' missing a word, shows its own message, so there is one dialog per
                            ' such line.
                            If LineaOriginal <> "" Then MsgBox("Ignorada la linea " & LineaOriginal)
                    End Select
                End While
            Catch ex As Exception
                MsgBox("Error en la linea " & LineaOriginal & ex.Message)
                Return False
            Finally
                Lector.Close()
            End Try

            MsgBox("Conversion correcta en " & Fichero.FullName)
            Return True
        Catch ex As Exception
            MsgBox("Error en Convertir_GSI_a_XYZ_2 " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Converts a GSI observation file into RW5-style text records in a ".txt" file of the same
    ''' base name in the export folder, with SacaRW5GSI classifying each line. A station line writes
    ''' SP and OC records and makes the next shot a BK record; later shots become SS records
    ''' carrying the code. An LS record with HI and HR precedes any shot whose m differs from the
    ''' stored prism height.
    ''' </summary>
    Public Shared Function Convertir_GSI_a_Obs(ByRef Fichero As IO.FileInfo) As Boolean
        Try
            ' strFI keeps the current station name, written as OP in every BK and SS record;
            ' before any station it is empty.
            Dim strFI As String = ""
            Dim dblAltAparato As Double = -999
            Dim dblAltPrisma As Double = -999
            Dim strMem As String = ""
            Dim strMemAnterior As String = ""

            ' Valido is True only between a station line and its first shot, and it selects BK for
            ' that shot; it also starts True, so a shot before any station is written as BK.
            Dim Valido As Boolean = True
            Dim RespuestaDesconocido As MsgBoxResult = MsgBox("¿Rellenar codigos desconocidos?", MsgBoxStyle.YesNo, "Aviso")

            Dim FicheroOBS As String = PDConstantes.DirectorioExport.FullName & "\" & Fichero.Name.Substring(0, Fichero.Name.Length - 4) & ".txt"
            Dim FicheroINFO As New IO.FileInfo(FicheroOBS)
            If FicheroINFO.Exists Then
                If MsgBox("El archivo de salida " & FicheroOBS & " ya existe. ¿Quieres sobrescribirlo?", MsgBoxStyle.YesNo, "Aviso") <> MsgBoxResult.Yes Then Return False
                FicheroINFO.Delete()
                FicheroINFO.Refresh()
            End If
            Dim Lector As New IO.StreamReader(Fichero.FullName, System.Text.Encoding.Default)
            Dim FicheroSalida As IO.StreamWriter
            FicheroSalida = New IO.StreamWriter(FicheroINFO.FullName, True)
            FicheroSalida.AutoFlush = True
            Dim Linea As String
            Dim ObtenerFormato As ObsGSI

            Try
                While Lector.Peek <> -1
                    Linea = Lector.ReadLine()
                    ObtenerFormato = SacaRW5GSI(Linea)
                    Select Case ObtenerFormato.Tipo
                        Case TipoLineaObsGSI.RW1 'Estación
                            strFI = ObtenerFormato.Nombre
                            dblAltAparato = ObtenerFormato.AltAparato
                            ' The baseline prism height is the instrument height, so the first
                            ' shot after a station gets an LS record only when its m differs from
                            ' HI.
                            dblAltPrisma = dblAltAparato
                            Valido = True
                            ' Station coordinates from words 84, 85 and 86 are written as E, N and
                            ' EL from x, y and z, with three decimals.
                            FicheroSalida.WriteLine("SP,PN" & ObtenerFormato.Nombre & ",E " & ObtenerFormato.XYZ.XYZ.x.ToString("0.000") & ",N " & ObtenerFormato.XYZ.XYZ.y.ToString("0.000") & ",EL " & ObtenerFormato.XYZ.XYZ.z.ToString("0.000") & ",--")
                            FicheroSalida.WriteLine("OC,OP" & ObtenerFormato.Nombre & ",E 0.000,N 0.000,EL 0.000,--")
                        Case TipoLineaObsGSI.RW5
                            ' The code comes from the code line just before the shot. Failing
                            ' that, it comes from strMemAnterior when filling was chosen, which
                            ' stays empty until the first non-empty code, or else it is "SIN".
                            ObtenerFormato.Codigo = strMem
                            ObtenerFormato.AltAparato = dblAltAparato

                            If ObtenerFormato.Codigo = "" Then
                                If RespuestaDesconocido = MsgBoxResult.Yes Then
                                    ObtenerFormato.Codigo = strMemAnterior
                                Else
                                    ObtenerFormato.Codigo = "SIN"
                                End If
                            End If

                            strMem = ""
                            If Valido Then
                                ' Prism heights are compared exactly as Doubles, and HI always
                                ' prints the station's instrument height.
                                If dblAltPrisma <> ObtenerFormato.Observacion.m Then
                                    FicheroSalida.WriteLine("LS,HI" & dblAltAparato.ToString("0.000") & ",HR" & ObtenerFormato.Observacion.m.ToString("0.000"))
                                End If
                                ' BK record: OP is the station, BP the target name, BS the LH
                                ' value in default formatting and BC the LV value with four
                                ' decimals; no distance or code is written.
                                FicheroSalida.WriteLine("BK,OP" & strFI & ",BP" & ObtenerFormato.Nombre & ",BS" & ObtenerFormato.Observacion.LH & ",BC" & ObtenerFormato.Observacion.LV.ToString("0.0000") & ",--")
                                Valido = False
                            Else
                                If dblAltPrisma <> ObtenerFormato.Observacion.m Then
                                    FicheroSalida.WriteLine("LS,HI" & dblAltAparato.ToString("0.000") & ",HR" & ObtenerFormato.Observacion.m.ToString("0.000"))
                                End If
                                ' SS record: AR is LH in default formatting, ZE is LV with four
                                ' decimals, SD is Dg with three, and the resolved code follows
                                ' "--".
                                FicheroSalida.WriteLine("SS,OP" & strFI & ",FP" & ObtenerFormato.Nombre & ",AR" & ObtenerFormato.Observacion.LH & ",ZE" & ObtenerFormato.Observacion.LV.ToString("0.0000") & ",SD" & ObtenerFormato.Observacion.Dg.ToString("0.000") & ",--" & ObtenerFormato.Codigo)
                            End If
                            ' From here on dblAltPrisma holds the last shot's m, so the next LS
                            ' appears only when m changes; HI stays the station's height.
                            dblAltPrisma = ObtenerFormato.Observacion.m
                        Case TipoLineaObsGSI.Codigo
                            strMem = ObtenerFormato.Codigo
                            If strMem <> "" Then strMemAnterior = strMem
                            ' SacaRW5GSI fills no m for code lines, so this takes the value a new
                            ' ObsGSI holds, and the next shot is compared against that.
                            dblAltPrisma = ObtenerFormato.Observacion.m
                        Case Else
                    End Select
                End While
            Catch ex As Exception
                MsgBox("Error en la linea " & Linea & ex.Message)
                Return False
            Finally
                Lector.Close()
                FicheroSalida.Close()
            End Try

            MsgBox("Conversion correcta en " & FicheroINFO.FullName & vbCrLf & "Formato : RW5")
            Return True

        Catch ex As Exception
            MsgBox("Error en Convertir_GSI_a_Obs " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Strips leading zeros from a GSI value: "0000000000000012" gives "12" and "00000.5" gives
    ''' ".5". When no character differs from '0', as for "0000" or an empty string, it returns "0",
    ''' so a zero value still reads as present. It returns empty only after an exception, with a
    ''' message.
    ''' </summary>
    Private Shared Function SacaDatoGSI(ByRef Cadena As String) As String
        Try
            For I As Integer = 0 To Cadena.Length - 1
                If Cadena.Substring(I, 1) <> "0" Then
                    Return Cadena.Substring(I, Cadena.Length - I)
                End If
            Next
            Return "0"
        Catch ex As Exception
            MsgBox("Error en SacaCodigoGSI " & ex.Message)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Finds the first word whose index part equals NumDato exactly and returns its value with
    ''' leading zeros stripped, prefixed with '-' when the word used '-' as separator. For "81..00"
    ''' and the word "81..00-0000000000123456" it returns "-123456", and a zero value gives "0" or
    ''' "-0". When no word matches it returns empty, which callers treat as missing.
    ''' </summary>
    Private Shared Function SacaDatoGSIPorNum(ByRef Campos() As String, ByRef NumDato As String) As String
        Try
            Dim Dat() As String
            Dim Positivo As Boolean

            ' Words are split at their sign as in Convertir_GSI_a_X_Y_Z; a word with neither sign,
            ' or with several, gives other than two parts and is passed over.
            For Each Campo As String In Campos
                If Campo.LastIndexOf("+"c) > -1 Then
                    Dat = Campo.Split("+"c)
                    Positivo = True
                Else
                    Dat = Campo.Split("-"c)
                    Positivo = False
                End If
                If Dat.Length = 2 Then
                    If Dat(0) = NumDato Then
                        If Positivo Then Return SacaDatoGSI(Dat(1))
                        Return "-" & SacaDatoGSI(Dat(1))
                    End If

                End If
            Next
            Return ""

        Catch ex As Exception
            MsgBox("Error en SacaCodigoGSI " & ex.Message)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Classifies one GSI line into an ObsGSI for Convertir_GSI_a_XYZ_2. Tipo stays 0 for Nothing,
    ''' blank, too short, unspaced or incomplete lines. A 41 line yields Codigo when its first word
    ''' does not start "41.", RW1 for OCUPAR with height and name, and RE for RE with a name. An 11
    ''' line yields RW5 only when all seven observation and coordinate words are found. A parsing
    ''' exception shows a message and returns the partly filled result.
    ''' </summary>
    Private Shared Function SacaObsGSI(ByRef Cadena As String) As ObsGSI
        Dim TempObsGSI = New ObsGSI
        Try
            TempObsGSI.Tipo = 0
            ' LineaOriginal reads "Nothing" only when no line was passed; otherwise it is the raw
            ' line, taken before any '*' is removed.
            TempObsGSI.LineaOriginal = "Nothing"
            If Cadena Is Nothing Then Return TempObsGSI
            TempObsGSI.LineaOriginal = Cadena

            If Cadena.Trim = "" Then Return TempObsGSI 'Linea en blanco
            ' Seven characters is the shortest line considered; shorter ones are returned
            ' unclassified without a message.
            If Cadena.Length < 7 Then Return TempObsGSI 'Linea demasiado corta

            If (Cadena.Length > 1) AndAlso (Cadena.Substring(0, 1) = "*") Then Cadena = Cadena.Substring(1, (Cadena.Length - 1))
            Dim Datos() As String = Cadena.Split(" "c)
            If Datos.Length < 2 Then Return TempObsGSI 'Linea sin datos separados por espacios

            ' The type is the first two characters of the first word. A line starting with a space
            ' has an empty first word, so Substring throws and the Catch reports it.
            Dim Tipo As String = Datos(0).Substring(0, 2)

            If Tipo = "41" Then 'Linea de ocupación , referencia
                TempObsGSI.Codigo = ""
                ' The code is the text after '+' in the first word, with leading zeros stripped by
                ' SacaDatoGSI; without exactly one '+' it stays empty.
                Dim Codigo() As String = Datos(0).Split("+"c)
                If Codigo.Length = 2 Then
                    TempObsGSI.Codigo = SacaDatoGSI(Codigo(1))
                Else
                    TempObsGSI.Codigo = "" 'Linea sin datos separados por espacios
                End If

                ' A 41 word whose third character is not '.' is a plain code line, while "41."
                ' words are occupation or reference lines. Datos(0) needs at least three
                ' characters here, or Substring throws.
                If Not Datos(0).Substring(0, 3) = "41." Then
                    TempObsGSI.Tipo = TipoLineaObsGSI.Codigo
                    Return TempObsGSI
                End If
                ' Among "41." lines only OCUPAR and RE are recognised; any other code reaches the
                ' final Return with Tipo 0 and only Codigo filled.
                If TempObsGSI.Codigo = "OCUPAR" Then 'Linea de ocupaciones
                    'Buscar altura de aparato
                    Dim strNumDato As String = "44...."
                    Dim strTemp As String = SacaDatoGSIPorNum(Datos, strNumDato)
                    If strTemp <> "" Then
                        ' Instrument height is in thousandths, like coordinates, so "1550" gives
                        ' 1.55.
                        TempObsGSI.AltAparato = DoublePD_Parse(strTemp) / 1000
                    Else
                        MsgBox("Se esperaba altura de aparato correcta en la linea " & Cadena)
                        Return TempObsGSI
                    End If

                    'Buscar nombre de base
                    strNumDato = "42...." 'Name'
                    TempObsGSI.Nombre = SacaDatoGSIPorNum(Datos, strNumDato)
                    If TempObsGSI.Nombre = "" Then
                        MsgBox("Se esperaba nombre de base correcta en la linea " & Cadena)
                        Return TempObsGSI
                    End If

                    ' RW1 here carries only the height and the name; station coordinates are read
                    ' only by SacaRW5GSI.
                    TempObsGSI.Tipo = TipoLineaObsGSI.RW1

                    Return TempObsGSI

                ElseIf TempObsGSI.Codigo = "RE" Then 'Linea de referencia, anotacion del anterior punto visado
                    'Buscar código de lectura
                    Dim strNumDato As String = "42...." 'Name'
                    TempObsGSI.Nombre = SacaDatoGSIPorNum(Datos, strNumDato)
                    If TempObsGSI.Nombre = "" Then
                        MsgBox("Se esperaba nombre de referencia correcta en la linea " & Cadena)
                        Return TempObsGSI
                    End If

                    TempObsGSI.Tipo = TipoLineaObsGSI.RE
                    Return TempObsGSI
                End If

            ElseIf Tipo = "11" Then  'Linea de punto visado
                ' The shot name is the text after '+' in the first word, with leading zeros
                ' removed.
                Dim Nombre() As String = Datos(0).Split("+"c)
                If Not (Nombre.Length = 2) Then
                    MsgBox("Se esperaba nombre de visado correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.Nombre = SacaDatoGSI(Nombre(1))
                If TempObsGSI.Nombre = "" Then
                    MsgBox("Se esperaba nombre de visado correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If

                ' Each required word is looked up by its exact index. The first one missing shows
                ' a message and returns with Tipo 0, leaving the fields found before it filled.
                Dim strNumDato As String = "21.032"
                Dim strTemp As String = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba LH correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                ' Angles use a divisor of 100000, so "21.032+0000000012345678" gives 123.45678;
                ' distances, m and coordinates use 1000.
                TempObsGSI.Observacion.LH = DoublePD_Parse(strTemp) / 100000

                strNumDato = "22.032"
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba LV correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.Observacion.LV = DoublePD_Parse(strTemp) / 100000

                strNumDato = "31..00"        'Dg
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba Dg correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                ' The '-' that SacaDatoGSIPorNum puts in front is passed to DoublePD_Parse
                ' together with the digits; no separate sign step follows.
                TempObsGSI.Observacion.Dg = DoublePD_Parse(strTemp) / 1000

                strNumDato = "87..10"        'M
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba m correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.Observacion.m = DoublePD_Parse(strTemp) / 1000

                strNumDato = "81..00"        'X
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba x correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.XYZ.XYZ.x = DoublePD_Parse(strTemp) / 1000

                strNumDato = "82..00"        'Y
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba y correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.XYZ.XYZ.y = DoublePD_Parse(strTemp) / 1000

                strNumDato = "83..00"        'Z
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba z correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.XYZ.XYZ.z = DoublePD_Parse(strTemp) / 1000


                ' Reached only when all seven words were found.
                TempObsGSI.Tipo = TipoLineaObsGSI.RW5


            End If
            Return TempObsGSI

        Catch ex As Exception
            MsgBox("Error en SacaObsGSI " & ex.Message)
            Return TempObsGSI
        End Try
    End Function

    ''' <summary>
    ''' Same classification as SacaObsGSI, used by Convertir_GSI_a_Obs. The one difference is that
    ''' an OCUPAR line also reads the station's x, y and z from words 84, 85 and 86, in thousandths.
    ''' </summary>
    Private Shared Function SacaRW5GSI(ByRef Cadena As String) As ObsGSI
        Dim TempObsGSI = New ObsGSI
        Try
            TempObsGSI.Tipo = 0
            TempObsGSI.LineaOriginal = "Nothing"
            If Cadena Is Nothing Then Return TempObsGSI
            TempObsGSI.LineaOriginal = Cadena

            If Cadena.Trim = "" Then Return TempObsGSI 'Linea en blanco
            If Cadena.Length < 7 Then Return TempObsGSI 'Linea demasiado corta

            If (Cadena.Length > 1) AndAlso (Cadena.Substring(0, 1) = "*") Then Cadena = Cadena.Substring(1, (Cadena.Length - 1))
            Dim Datos() As String = Cadena.Split(" "c)
            If Datos.Length < 2 Then Return TempObsGSI 'Linea sin datos separados por espacios

            Dim Tipo As String = Datos(0).Substring(0, 2)

            If Tipo = "41" Then 'Linea de ocupación , referencia
                TempObsGSI.Codigo = ""
                Dim Codigo() As String = Datos(0).Split("+"c)
                If Codigo.Length = 2 Then
                    TempObsGSI.Codigo = SacaDatoGSI(Codigo(1))
                Else
                    TempObsGSI.Codigo = "" 'Linea sin datos separados por espacios
                End If

                ' As in SacaObsGSI, a first word not starting "41." marks a code line.
                If Not Datos(0).Substring(0, 3) = "41." Then
                    TempObsGSI.Tipo = TipoLineaObsGSI.Codigo
                    Return TempObsGSI
                End If

                If TempObsGSI.Codigo = "OCUPAR" Then 'Linea de ocupaciones
                    'Buscar altura de aparato
                    Dim strNumDato As String = "44...."
                    Dim strTemp As String = SacaDatoGSIPorNum(Datos, strNumDato)
                    If strTemp <> "" Then
                        TempObsGSI.AltAparato = DoublePD_Parse(strTemp) / 1000
                    Else
                        MsgBox("Se esperaba altura de aparato correcta en la linea " & Cadena)
                        Return TempObsGSI
                    End If

                    'Buscar nombre de base
                    strNumDato = "42...." 'Name'
                    TempObsGSI.Nombre = SacaDatoGSIPorNum(Datos, strNumDato)
                    If TempObsGSI.Nombre = "" Then
                        MsgBox("Se esperaba nombre de base correcta en la linea " & Cadena)
                        Return TempObsGSI
                    End If


                    ' Unlike the height and the name, these three words are not checked for
                    ' presence before parsing.
                    strNumDato = "84..00" 'Est X
                    strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                    TempObsGSI.XYZ.XYZ.x = DoublePD_Parse(strTemp) / 1000
                    strNumDato = "85..00" 'Est Y
                    strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                    TempObsGSI.XYZ.XYZ.y = DoublePD_Parse(strTemp) / 1000
                    strNumDato = "86..00" 'Est Z
                    strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                    TempObsGSI.XYZ.XYZ.z = DoublePD_Parse(strTemp) / 1000

                    ' RW1 here carries the name, instrument height and station coordinates, all of
                    ' which Convertir_GSI_a_Obs writes out.
                    TempObsGSI.Tipo = TipoLineaObsGSI.RW1

                    Return TempObsGSI

                ElseIf TempObsGSI.Codigo = "RE" Then 'Linea de referencia, anotacion del anterior punto visado
                    'Buscar código de lectura
                    Dim strNumDato As String = "42...." 'Name'
                    TempObsGSI.Nombre = SacaDatoGSIPorNum(Datos, strNumDato)
                    If TempObsGSI.Nombre = "" Then
                        MsgBox("Se esperaba nombre de referencia correcta en la linea " & Cadena)
                        Return TempObsGSI
                    End If

                    TempObsGSI.Tipo = TipoLineaObsGSI.RE
                    Return TempObsGSI
                End If

            ElseIf Tipo = "11" Then  'Linea de punto visado
                ' Shot parsing matches SacaObsGSI word for word, with the same seven required
                ' words and divisors.
                Dim Nombre() As String = Datos(0).Split("+"c)
                If Not (Nombre.Length = 2) Then
                    MsgBox("Se esperaba nombre de visado correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.Nombre = SacaDatoGSI(Nombre(1))
                If TempObsGSI.Nombre = "" Then
                    MsgBox("Se esperaba nombre de visado correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                Dim strTemp As String
                Dim strNumDato As String = "21.032"
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba LH correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.Observacion.LH = DoublePD_Parse(strTemp) / 100000

                strNumDato = "22.032"
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba LV correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.Observacion.LV = DoublePD_Parse(strTemp) / 100000

                strNumDato = "31..00"        'Dg
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba Dg correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.Observacion.Dg = DoublePD_Parse(strTemp) / 1000

                strNumDato = "87..10"        'M
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba m correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                ' m feeds the HR value and the prism-height change test in Convertir_GSI_a_Obs.
                TempObsGSI.Observacion.m = DoublePD_Parse(strTemp) / 1000

                strNumDato = "81..00"        'X
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba x correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.XYZ.XYZ.x = DoublePD_Parse(strTemp) / 1000

                strNumDato = "82..00"        'Y
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba y correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.XYZ.XYZ.y = DoublePD_Parse(strTemp) / 1000

                strNumDato = "83..00"        'Z
                strTemp = SacaDatoGSIPorNum(Datos, strNumDato)
                If strTemp = "" Then
                    MsgBox("Se esperaba z correcto en la linea " & Cadena)
                    Return TempObsGSI
                End If
                TempObsGSI.XYZ.XYZ.z = DoublePD_Parse(strTemp) / 1000

                TempObsGSI.Tipo = TipoLineaObsGSI.RW5


            End If
            Return TempObsGSI

        Catch ex As Exception
            MsgBox("Error en SacaRW5GSI " & ex.Message)
            Return TempObsGSI
        End Try
    End Function

    ''' <summary>
    ''' Maps the separator option to the character used to split input rows and join output fields:
    ''' a comma or a space.
    ''' </summary>
    Public Shared Function SeparadorFichero(ByRef Separador As Separadores) As Char
        Select Case Separador
            Case Separadores.comas : Return ","c
            Case Separadores.espacios : Return " "c
        End Select
    End Function

    ''' <summary>
    ''' Reads a comma-separated BAK listing into PuntoWALKER records, in file order, one for each
    ''' line whose second field is "[POINT]" or "[LINE]". The name comes from field 3, the code from
    ''' field 8, and the date and time from field 17. A record is kept only when ExtraerHora and
    ''' ExtraerFecha both return non-zero. Returns Nothing when no record qualifies, when field 17
    ''' does not split into two parts, or after an exception.
    ''' </summary>
    Public Shared Function LeerPuntosBAK(ByRef Fichero As IO.FileInfo) As PuntoWALKER()
        Try
            Dim Lector As New IO.StreamReader(Fichero.FullName, System.Text.Encoding.Default)
            Dim Linea As String
            Dim Datos As String()
            Dim Pto As PuntoWALKER
            Dim LstPtoWalker As PuntoWALKER()

            Try
                While Lector.Peek <> -1
                    Linea = Lector.ReadLine
                    Datos = Linea.Split(","c) '15   [POINT]            PUNTO DE CONTROL              0 STS123    1102004 16:18:42    0 OK                0.000000000000000   0.00     2    0.000,   1.0000,   1.0000,   1.0000,   1.0000,    0,     0,     0      1240041510297004000000100000000000000000000000000000000000000.0000
                    If Datos.Length >= 8 Then
                        ' Under Option Compare Text these tags match in any case.
                        If (Datos(1).Trim = "[POINT]") OrElse (Datos(1).Trim = "[LINE]") Then 'Comprovar si cambio de tipo de archivo bak
                            ' Pto is cleared for each record before its fields are filled.
                            Pto = Nothing
                            Pto.Pto.Nombre = Datos(3).Trim  'NameA
                            Pto.Pto.Codigo = Datos(8).Trim  'Code

                            ' Field 17 is compacted and trimmed, then must split on a space into
                            ' exactly a date and a time; any other shape ends the whole read with
                            ' Nothing.
                            Dim Hr() As String = ImportPD.CompactaCadena(Datos(17)).Trim.Split(" "c)
                            If Hr.Length <> 2 Then
                                MsgBox("Error al intentar sacar la fecha y hora del archivo .BAK")
                                Return Nothing
                            End If

                            Pto.Hora = ExtraerHora(Hr(1))
                            Pto.Fecha = ExtraerFecha(Hr(0))
                            ' Records without a readable date or time are left out, since
                            ' Asociar_BAK_ALL matches on both.
                            If (Pto.Hora <> 0) AndAlso (Pto.Fecha <> 0) Then
                                If LstPtoWalker Is Nothing Then
                                    ReDim LstPtoWalker(0)
                                Else
                                    ReDim Preserve LstPtoWalker(LstPtoWalker.Length)
                                End If
                                LstPtoWalker(LstPtoWalker.Length - 1) = Pto
                            End If
                        End If
                    End If
                End While
                Return LstPtoWalker
            Catch ex As Exception
                MsgBox("Error en la linea " & Linea & ex.Message)
                Return Nothing
            Finally
                Lector.Close()
            End Try
        Catch ex As Exception
            MsgBox("Error en LeerPuntosBAK " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Matches records of a second listing to the BAK points from LeerPuntosBAK by equal date and
    ''' time, then merges consecutive results with the same name into their average. Each record
    ''' starts at a line beginning "name" or "nombre", followed by an antenna-height line and then
    ''' four lines starting "x:", the fourth holding the coordinates. Matched records take name and
    ''' code from the BAK point and keep their own coordinates plus Anexo. Both inputs must ascend
    ''' by date and time, since one forward index walks PtosBAK.
    ''' </summary>
    Public Shared Function Asociar_BAK_ALL(ByRef PtosBAK() As PuntoWALKER, ByRef Fichero As IO.FileInfo, ByRef PuntosCalculados() As PuntoWALKER) As Boolean
        ' Cleared at entry, so results never mix with those of a previous call.
        PuntosCalculados = Nothing
        Try
            Dim Lector As New IO.StreamReader(Fichero.FullName, System.Text.Encoding.Default)
            Dim Linea As String
            Dim Datos As String()
            Dim strTmp As String
            Dim AlturaAntena As String
            Dim Tipo As String
            Dim IndiceBak As Integer = 0

            Try
                While Lector.Peek <> -1
                    Linea = Lector.ReadLine

                    ' StartsWith is not governed by Option Compare, so the line is lowered first
                    ' to accept any case.
                    If (Linea.ToLower.StartsWith("name")) OrElse (Linea.ToLower.StartsWith("nombre")) Then
                        Dim PtoBak As PuntoWALKER = Nothing
                        ' The header must compact to exactly four tokens, the third a date and the
                        ' fourth a time.
                        Datos = ImportPD.CompactaCadena(Linea).Trim.Split(" "c)
                        If Datos.Length <> 4 Then
                            MsgBox("Error de formato en la linea " & Linea)
                            Return False
                        End If
                        PtoBak.Hora = ExtraerHora(Datos(3))
                        PtoBak.Fecha = ExtraerFecha(Datos(2))

                        'Sacar alt antena
                        strTmp = Lector.ReadLine
                        ' Antenna height is the rest of the line after "Alt. Antena", or after
                        ' "High of Antenna" plus one more character. It stays "0" when neither
                        ' label is present, and a Substring error is swallowed, also leaving "0".
                        Dim k = strTmp.IndexOf("Alt. Antena")
                        Dim k2 = strTmp.IndexOf("High of Antenna")
                        AlturaAntena = "0"
                        Try
                            If Not (k = -1) Then
                                AlturaAntena = strTmp.Substring(k + "Alt. Antena".Length, strTmp.Length - (k + "Alt. Antena".Length))
                            ElseIf Not (k2 = -1) Then
                                AlturaAntena = strTmp.Substring(k2 + "High of Antenna".Length + 1, strTmp.Length - (k2 + "High of Antenna".Length + 1))
                            End If
                        Catch ex As Exception

                        End Try


                        'Buscar punto postprocesado
                        Dim Salir As Boolean = False
                        ' Salir stays False only when each of the four lines starts with "x:", and
                        ' strTmp then holds the fourth. Otherwise the record is skipped without a
                        ' message and reading continues from the next line.
                        For I As Integer = 1 To 4
                            strTmp = Lector.ReadLine
                            If Not strTmp.ToLower.StartsWith("x:") Then
                                Salir = True
                                Exit For
                            End If
                        Next




                        If Not Salir Then 'Si se ha salido por el else falso no se podra buscar la cadena correcta
                            strTmp = strTmp.ToLower
                            If Not strTmp.StartsWith("x:") Then
                                MsgBox("Error de formato : se esperaba punto postprocesado en la quinta linea " & vbCrLf & Linea)
                                Return False
                            End If
                            ' The lowered, compacted line must have nine tokens: "x:", a value,
                            ' "y:", a value, "h:", a value, a token not read, the type, and a last
                            ' one starting "l1-".
                            Dim LineaFormato As String = ImportPD.CompactaCadena(strTmp).Trim
                            Datos = LineaFormato.Split(" "c)
                            If Datos.Length <> 9 Then
                                MsgBox("Error de formato en la linea " & strTmp)
                                Return False
                            End If

                            If Not (Datos(8).Trim.StartsWith("l1-")) Then
                                MsgBox("Error de formato : se esperaba l1-")
                                Return False
                            Else
                                ' strTmp now holds the last token without "l1-", and it becomes
                                ' the first part of Anexo.
                                strTmp = Datos(8).Replace("l1-", "")
                            End If

                            If Not (Datos(0).Trim = "x:") Then
                                MsgBox("Error de formato : se esperaba x:")
                                Return False
                            End If

                            If Not (Datos(2).Trim = "y:") Then
                                MsgBox("Error de formato : se esperaba y:")
                                Return False
                            End If

                            If Not (Datos(4).Trim = "h:") Then
                                MsgBox("Error de formato : se esperaba h:")
                                Return False
                            End If
                            Tipo = Datos(7)

                            ' The value after "y:" is stored as x and the value after "x:" as y;
                            ' the value after "h:" is z.
                            PtoBak.Pto.Coordenadas.XYZ.x = DoublePD_Parse(Datos(3))
                            PtoBak.Pto.Coordenadas.XYZ.y = DoublePD_Parse(Datos(1))
                            PtoBak.Pto.Coordenadas.XYZ.z = DoublePD_Parse(Datos(5))

                            ' Anexo joins the l1- suffix, the type token and the antenna height
                            ' with commas.
                            PtoBak.Anexo = strTmp & ","c & Tipo & ","c & AlturaAntena

                            ' Records without a readable date or time are never matched and do not
                            ' move the BAK index.
                            If (PtoBak.Hora <> 0) AndAlso (PtoBak.Fecha <> 0) Then
                                Dim YaLocalizado As Boolean = False
                                ' Walks PtosBAK forward from IndiceBak. A BAK point earlier than
                                ' this record is passed and never revisited. An equal date and
                                ' time lends its name and code, appends the record and advances
                                ' the index. A later BAK point ends the search, leaving the record
                                ' unmatched and the index in place. With BAK times 101500 and
                                ' 102000 on one date, a record at 102000 skips the first and
                                ' matches the second.
                                Do
                                    ' Once the index reaches the end, this record and every later
                                    ' one stay unmatched, since the index never moves back.
                                    If IndiceBak >= PtosBAK.Length Then Exit Do
                                    Select Case PtoBak.Fecha
                                        Case PtosBAK(IndiceBak).Fecha
                                            Select Case PtoBak.Hora
                                                Case PtosBAK(IndiceBak).Hora
                                                    If PuntosCalculados Is Nothing Then
                                                        ReDim PuntosCalculados(0)
                                                    Else
                                                        ReDim Preserve PuntosCalculados(PuntosCalculados.Length)
                                                    End If
                                                    PtoBak.Pto.Nombre = PtosBAK(IndiceBak).Pto.Nombre
                                                    PtoBak.Pto.Codigo = PtosBAK(IndiceBak).Pto.Codigo
                                                    PuntosCalculados(PuntosCalculados.Length - 1) = PtoBak
                                                    IndiceBak += 1
                                                    YaLocalizado = True
                                                Case Is > PtosBAK(IndiceBak).Hora
                                                    IndiceBak += 1
                                                    'Continuar buscando
                                                Case Is < PtosBAK(IndiceBak).Hora
                                                    'Este punto del GSI no esta en los ficheros BAK, no se puede sincronizar
                                                    YaLocalizado = True
                                            End Select
                                        Case Is > PtosBAK(IndiceBak).Fecha
                                            IndiceBak += 1
                                            'Continuar buscando
                                        Case Is < PtosBAK(IndiceBak).Fecha
                                            'Este punto del GSI no esta en los ficheros BAK, no se puede sincronizar
                                            YaLocalizado = True
                                    End Select
                                Loop Until YaLocalizado
                            End If
                        End If
                    End If
                End While
                If Not (PuntosCalculados Is Nothing) Then
                    ' The count is taken before averaging and compared with the number of BAK
                    ' points.
                    If PuntosCalculados.Length <> PtosBAK.Length Then MsgBox("Asociados " & PuntosCalculados.Length & " puntos de " & PtosBAK.Length & " posibles")
                    Dim StrNombreAnt As String
                    Dim Promedio_Punto As PuntoDoubleSimple
                    Dim Repeticiones As Integer
                    Dim Promedio As Boolean
                    Dim ListaPuntosPromediados() As PuntoWALKER
                    ' Only consecutive entries with the same name are merged, and names differing
                    ' only in case count as equal. Each run yields one entry, copied from its last
                    ' element, with averaged coordinates: A at x 10, A at x 12 and B at x 5 give A
                    ' at 11 and B at 5.
                    For I As Integer = 0 To PuntosCalculados.Length - 1
                        If I = 0 Then
                            Promedio = True
                        Else
                            If Not (StrNombreAnt = PuntosCalculados(I).Pto.Nombre) Then
                                Promedio = True
                                ' A new name closes the previous run: its sum is divided by its
                                ' count and stored with the data of the run's last element.
                                Promedio_Punto.x = Promedio_Punto.x / Repeticiones
                                Promedio_Punto.y = Promedio_Punto.y / Repeticiones
                                Promedio_Punto.z = Promedio_Punto.z / Repeticiones
                                If ListaPuntosPromediados Is Nothing Then
                                    ReDim ListaPuntosPromediados(0)
                                Else
                                    ReDim Preserve ListaPuntosPromediados(ListaPuntosPromediados.Length)
                                End If
                                ListaPuntosPromediados(ListaPuntosPromediados.Length - 1) = PuntosCalculados(I - 1)
                                ListaPuntosPromediados(ListaPuntosPromediados.Length - 1).Pto.Coordenadas.XYZ = Promedio_Punto
                            Else
                                Promedio = False
                                Repeticiones += 1
                                Promedio_Punto.x += PuntosCalculados(I).Pto.Coordenadas.XYZ.x
                                Promedio_Punto.y += PuntosCalculados(I).Pto.Coordenadas.XYZ.y
                                Promedio_Punto.z += PuntosCalculados(I).Pto.Coordenadas.XYZ.z

                            End If
                        End If
                        ' Starting a run resets the count to 1 and the sum to this entry's
                        ' coordinates.
                        If Promedio Then
                            StrNombreAnt = PuntosCalculados(I).Pto.Nombre
                            Repeticiones = 1
                            Promedio_Punto = PuntosCalculados(I).Pto.Coordenadas.XYZ
                        End If
                    Next
                    ' The last run has no following name to close it, so it is averaged and stored
                    ' after the loop.
                    Promedio_Punto.x = Promedio_Punto.x / Repeticiones
                    Promedio_Punto.y = Promedio_Punto.y / Repeticiones
                    Promedio_Punto.z = Promedio_Punto.z / Repeticiones
                    If ListaPuntosPromediados Is Nothing Then
                        ReDim ListaPuntosPromediados(0)
                    Else
                        ReDim Preserve ListaPuntosPromediados(ListaPuntosPromediados.Length)
                    End If
                    ListaPuntosPromediados(ListaPuntosPromediados.Length - 1) = PuntosCalculados(PuntosCalculados.Length - 1)
                    ListaPuntosPromediados(ListaPuntosPromediados.Length - 1).Pto.Coordenadas.XYZ = Promedio_Punto
                    ' The caller receives the averaged list, not the raw matches.
                    PuntosCalculados = ListaPuntosPromediados
                End If
            Catch ex As Exception
                ' strTmp holds the latest auxiliary line read, not the record header.
                MsgBox("Error en la linea " & strTmp & ex.Message)
                Return False
            Finally
                Lector.Close()
            End Try

            ' True is also returned when no record matched, in which case PuntosCalculados stays
            ' Nothing.
            Return True
        Catch ex As Exception
            MsgBox("Error en Asociar_BAK_ALL " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Turns a "yyyy-mm-dd" text, optionally preceded by "time:" or "observacion:", into the
    ''' integer yyyymmdd, so later days compare greater. Any other shape returns 0, which callers
    ''' read as no date. After an exception a message is shown and the function ends returning 0,
    ''' the Integer default.
    ''' </summary>
    Private Shared Function ExtraerFecha(ByRef Dato As String) As Integer
        Try
            ' Dato is ByRef, so removing the prefix also changes the caller's string or array
            ' element.
            If Dato.ToLower.StartsWith("time:") Then
                Dato = Dato.Substring("time:".Length, Dato.Length - "time:".Length)
            End If
            If Dato.ToLower.StartsWith("observacion:") Then
                Dato = Dato.Substring("observacion:".Length, Dato.Length - "observacion:".Length)
            End If
            Dim Campos() As String = Dato.Split("-"c)
            If Campos.Length <> 3 Then Return 0
            If Not ((Campos(0).Length = 4) AndAlso (Campos(1).Length = 2) AndAlso (Campos(2).Length = 2)) Then Return 0 'No es un formato de fecha
            Dim Temp As String = Campos(0) & Campos(1) & Campos(2)
            Return Convert.ToInt32(DoublePD_Parse(Temp))
        Catch ex As Exception
            MsgBox("Error en ExtraerFecha " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Turns "hh:mm:ss" into the integer hhmmss, so "10:15:30" gives 101530 and times within one
    ''' day compare in order. The seconds part may be longer than two characters. The joined digits
    ''' are parsed by DoublePD_Parse and converted with Convert.ToInt32, which rounds any fraction
    ''' to the nearest integer. Malformed input returns 0, and after an exception a message is shown
    ''' and 0 is returned as well.
    ''' </summary>
    Private Shared Function ExtraerHora(ByRef Dato As String) As Integer
        Try
            Dim Campos() As String = Dato.Split(":"c)
            If Campos.Length <> 3 Then Return 0 'Error de formato
            If Not ((Campos(0).Length = 2) AndAlso (Campos(1).Length = 2) AndAlso (Campos(2).Length >= 2)) Then Return 0 'No es un formato de hora
            Dim Temp As String = Campos(0) & Campos(1) & Campos(2)
            Return Convert.ToInt32(DoublePD_Parse(Temp))
        Catch ex As Exception
            MsgBox("Error en ExtraerHora " & ex.Message)
        End Try

    End Function
End Class
End Namespace
