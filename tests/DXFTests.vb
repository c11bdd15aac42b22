''' <summary>
''' Checks the DXF conversion, which writes each POINT of a drawing as a GSI line. It also checks
''' the X_Y_Z_2 list-to-DXF conversion by reading its output back, and the X_Y_Z_C conversion, which
''' joins bases with observations. Dibujo wraps the given entity lines in an ENTITIES section closed
''' by EOF and saves them in the import folder.
''' </summary>
Public Class DXFTests
    Inherits PruebaVentana

    Private Function Dibujo(ByVal ParamArray Entidades() As String) As String
        Return Importar("plano.dxf", {"  0", "SECTION", "  2", "ENTITIES"}.Concat(Entidades).Concat({"  0", "ENDSEC", "  0", "EOF"}).ToArray())
    End Function

    <Fact>
    Public Sub DXF_EscribeLosPuntosEnGSI()
        ' Group codes 10, 20 and 30 hold X, Y and Z.
        Dim Ruta = Dibujo("  0", "POINT", "  8", "0", " 10", "12.3456", " 20", "-5.5", " 30", "1.0",
                          "  0", "POINT", "  8", "0", " 10", "1", " 20", "2", " 30", "3")

        Convertir(TiposFormatos.DXF, Ruta)

        ' Each point is numbered by its order after *1100. Each coordinate times 1000, rounded,
        ' fills 16 digits after its sign: 12.3456 gives 12346 and -5.5 gives 5500 with a minus
        ' sign.
        Assert.Equal({"*110001+0000000000000001 81..00+0000000000012346 82..00-0000000000005500 83..00+0000000000001000",
                      "*110002+0000000000000002 81..00+0000000000001000 82..00+0000000000002000 83..00+0000000000003000"}, Exportado("plano.gsi"))
    End Sub

    <Fact>
    Public Sub DXF_SinPuntos_NoSeConvierte()
        ' A LINE alone gives no point, so nothing is written.
        Dim Ruta = Dibujo("  0", "LINE", "  8", "0", " 10", "1", " 20", "2", " 30", "3", " 11", "4", " 21", "5", " 31", "6")

        Dim Mensajes = Convertir(TiposFormatos.DXF, Ruta)

        Assert.Equal({"El DXF no tiene puntos", "NO se ha realizado la conversion correctamente"}, Mensajes)
    End Sub

    <Fact>
    Public Sub X_Y_Z_2_EscribeElDXFQueSeLeeDeNuevo()
        ' Only P1 carries a code.
        Dim Ruta = Importar("lista.txt", "P1,1000.5,2000.25,100,MURO", "P2,1001,2001,101")

        Dim Mensajes = Convertir(TiposFormatos.X_Y_Z_2, Ruta)
        Dim DXF = Exportado("lista.dxf")
        ' The DXF just written is converted back, so lista.gsi shows that the coordinates survive
        ' the round trip.
        Convertir(TiposFormatos.DXF, IO.Path.Combine(DirectorioExport.FullName, "lista.dxf"))

        Assert.StartsWith("Conversion correcta en ", Mensajes.Single())
        ' Each value is the line after its group-code line. There are two layer entries per point:
        ' MURO for P1, and 0 for P2, which has no code.
        Assert.Equal({"MURO", "MURO", "0", "0"}, Enumerable.Range(1, DXF.Length - 1).Where(Function(I) DXF(I - 1) = "  8").Select(Function(I) DXF(I)))
        ' Group 1 carries each point's name, once per point.
        Assert.Equal({"P1", "P2"}, Enumerable.Range(1, DXF.Length - 1).Where(Function(I) DXF(I - 1) = "  1").Select(Function(I) DXF(I)))
        ' The GSI numbers the points 1 and 2 rather than naming them P1 and P2, and 1000.5 becomes
        ' 1000500.
        Assert.Equal({"*110001+0000000000000001 81..00+0000000001000500 82..00+0000000002000250 83..00+0000000000100000",
                      "*110002+0000000000000002 81..00+0000000001001000 82..00+0000000002001000 83..00+0000000000101000"}, Exportado("lista.gsi"))
    End Sub

    <Fact>
    Public Sub X_Y_Z_C_EscribeListasConYSinCodigoYElDXF()
        ' Two bases, B01 and B02, with known coordinates.
        Dim Bases = Importar("bases.gsi",
            "*110001+0000000000000B01 81..00+0000000001000000 82..00+0000000002000000 83..00+0000000000100000 ",
            "*110002+0000000000000B02 81..00+0000000001000000 82..00+0000000002050000 83..00+0000000000100000 ")
        ' This file holds a MURO code line, a station on B01 with instrument height 1600, and
        ' references to B02. It also holds three shots, one of them back on B02.
        Dim Observaciones = Importar("obra.gsi",
            "*410001+0000000000000MURO ",
            "*41....+0000000000OCUPAR 42....+0000000000000B01 44....+0000000000001600 ",
            "*41....+00000000000000RE 42....+0000000000000B02 ",
            "*110002+0000000000000B02 21.032+0000000000000000 22.032+0000000009000000 31..00+0000000000050000 87..10+0000000000001500 81..00+0000000001000000 82..00+0000000002050000 83..00+0000000000100000 ",
            "*110004+0000000000000101 21.032+0000000010000000 22.032+0000000009000000 31..00+0000000000010000 87..10+0000000000001500 81..00+0000000001010000 82..00+0000000002000000 83..00+0000000000100000 ",
            "*110005+0000000000000102 21.032+0000000020000000 22.032+0000000009500000 31..00+0000000000020000 87..10+0000000000001500 81..00+0000000001020000 82..00+0000000002000000 83..00+0000000000100000 ",
            "*41....+00000000000000RE 42....+0000000000000B02 ")

        ' A single Yes/No answer, No, is queued.
        Dim Mensajes = Convertir(TiposFormatos.X_Y_Z_C, Bases, Observaciones, MsgBoxResult.No)

        ' The bases take code TEC, and B02 appears once even though it is also shot. 101 takes
        ' MURO and 102 takes SIN. Coordinates are the 81, 82 and 83 words divided by 1000, written
        ' without trailing zeros.
        Assert.Equal({"B01,1000,2000,100,TEC", "B02,1000,2050,100,TEC", "101,1010,2000,100,MURO", "102,1020,2000,100,SIN"}, Exportado("obra_CC.txt"))
        Assert.Equal({"B01,1000,2000,100", "B02,1000,2050,100", "101,1010,2000,100", "102,1020,2000,100"}, Exportado("obra_SC.txt"))
        Assert.Equal(4, Exportado("obra_CC.dxf").Count(Function(L) L = "POINT"))
        ' The final message lists the three files made, each on its own line.
        Assert.Equal("Se han creado los siguientes archivos : " & vbCrLf & "obra_CC.txt" & vbCrLf & "obra_SC.txt" & vbCrLf & "obra_CC.dxf", Mensajes.Last())
    End Sub

End Class
