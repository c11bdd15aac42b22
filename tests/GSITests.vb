''' <summary>
''' Checks conversions between GSI and comma lists through the window. GSI_16 and GSI_8 read point
''' lines, with code lines placed before or after their points, and X_Y_Z writes GSI. GSI_OBSERV
''' turns station and shot lines into SP, OC, LS, BK and SS records. P1, P2 and P3 are complete
''' point lines whose coordinates, divided by 1000, run from 1 to 9.
''' </summary>
Public Class GSITests
    Inherits PruebaVentana

    Private Const P1 As String = "*110002+00000000000000P1 81..00+0000000000001000 82..00+0000000000002000 83..00+0000000000003000 "
    Private Const P2 As String = "*110003+00000000000000P2 81..00+0000000000004000 82..00+0000000000005000 83..00+0000000000006000 "
    Private Const P3 As String = "*110005+00000000000000P3 81..00+0000000000007000 82..00+0000000000008000 83..00+0000000000009000 "

    <Fact>
    Public Sub GSI_16_EscribeNombreYCoordenadas()
        ' The 81, 82 and 83 words divided by 1000 give the coordinates, and the name field loses
        ' its leading zeros.
        Dim Ruta = Importar("obra.gsi", "*110001+0000000000000P12 81..00+0000000001234567 82..00+0000000007654321 83..00-0000000000100000 ")

        Dim Mensajes = Convertir(TiposFormatos.GSI_16, Ruta)

        Assert.Equal({"P12,1234.567,7654.321,-100.000"}, Exportado("obra.txt"))
        Assert.StartsWith("Conversion correcta en ", Mensajes.Single())
    End Sub

    <Fact>
    Public Sub GSI_8_CodigoAntesDeSusPuntos()
        Dim Ruta = Importar("obra.gsi", "*410001+0000000000000MURO ", P1, P2, "*410004+000000000000ARBOL ", P3)

        ' Yes says the codes come before their points, and No declines filling unknown codes.
        Dim Mensajes = Convertir(TiposFormatos.GSI_8, Ruta, MsgBoxResult.Yes, MsgBoxResult.No)

        Assert.Equal({"P1,1.000,2.000,3.000,MURO", "P2,4.000,5.000,6.000,MURO", "P3,7.000,8.000,9.000,ARBOL"}, Exportado("obra.txt"))
        ' The two questions are asked in this order, which is the order the answers are queued in.
        Assert.Equal({"¿El método de los códigos es GRAB ANTES?", "¿Rellenar codigos desconocidos?"}, Mensajes.Take(2))
    End Sub

    ''' <summary>
    ''' A code after its point gives it to that point; with unknown codes filled, a point that a
    ''' code line does not follow at once takes the code that comes before the next point.
    ''' </summary>
    <Fact>
    Public Sub GSI_8_CodigoDespuesYRellenarDesconocidos()
        ' This line has only an X word.
        Dim Incompleto = "*110009+00000000000000P9 81..00+0000000000001000 "
        Dim Ruta = Importar("obra.gsi", P1, Incompleto, "*410003+0000000000000MURO ", P2, P3, "*410006+000000000000ARBOL ")

        Convertir(TiposFormatos.GSI_8, Ruta, MsgBoxResult.No, MsgBoxResult.Yes)

        ' P9 is left out, yet MURO still reaches P1 across it. No code line follows P2 before P3,
        ' so P2's code is empty.
        Assert.Equal({"P1,1.000,2.000,3.000,MURO", "P2,4.000,5.000,6.000,", "P3,7.000,8.000,9.000,ARBOL"}, Exportado("obra.txt"))
    End Sub

    <Fact>
    Public Sub X_Y_Z_EscribeElGSIConSignos()
        ' The second line is too short to be a point and writes nothing.
        Dim Ruta = Importar("obra.txt", "P12,1234.567,7654.321,-100.5,MURO", "corta,1")

        Convertir(TiposFormatos.X_Y_Z, Ruta)

        ' The code is dropped and a 71 word of zeros is added. -100.5 becomes 100500 after a minus
        ' sign.
        Assert.Equal({"*110001+0000000000000P12 71....+0000000000000000 81..00+0000000001234567 82..00+0000000007654321 83..00-0000000000100500 "}, Exportado("obra.gsi"))
    End Sub

    <Fact>
    Public Sub SobrescribirContestadoNo_DejaElArchivo()
        Dim Ruta = Importar("obra.txt", "P12,1,2,3")
        ' An older obra.gsi makes the window ask whether to overwrite it.
        IO.File.WriteAllText(IO.Path.Combine(DirectorioExport.FullName, "obra.gsi"), "anterior")

        Dim Mensajes = Convertir(TiposFormatos.X_Y_Z, Ruta, MsgBoxResult.No)

        ' Answering No keeps the old content, and the last message reports the failure.
        Assert.Equal({"anterior"}, Exportado("obra.gsi"))
        Assert.Equal("NO se ha realizado la conversion correctamente", Mensajes.Last())
    End Sub

    <Fact>
    Public Sub GSI_OBSERV_EscribeRegistrosRW5()
        ' The station line carries B01's coordinates in words 84 to 86 and an instrument height of
        ' 1600. The first shot, to B02, is the backsight.
        Dim Ruta = Importar("campo.gsi",
            "*41....+0000000000OCUPAR 42....+0000000000000B01 44....+0000000000001600 84..00+0000000001000000 85..00+0000000002000000 86..00+0000000000100000 ",
            "*110002+0000000000000B02 21.032+0000000000000000 22.032+0000000009000000 31..00+0000000000050000 87..10+0000000000001500 81..00+0000000001000000 82..00+0000000002050000 83..00+0000000000100000 ",
            "*410003+0000000000000MURO ",
            "*110004+0000000000000101 21.032+0000000010000000 22.032+0000000009000000 31..00+0000000000010000 87..10+0000000000001500 81..00+0000000001010000 82..00+0000000002000000 83..00+0000000000100000 ",
            "*110005+0000000000000102 21.032+0000000020000000 22.032+0000000009500000 31..00+0000000000020000 87..10+0000000000001700 81..00+0000000001020000 82..00+0000000002000000 83..00+0000000000100000 ")

        Convertir(TiposFormatos.GSI_OBSERV, Ruta, MsgBoxResult.Yes)

        ' HI is the 44 word and HR the 87 word, each divided by 1000. Angles in words 21 and 22
        ' are divided by 100000, so 9000000 gives 90.0000, and the distance in word 31 is divided
        ' by 1000. The MURO code stays for 102 as well.
        Assert.Equal({"SP,PNB01,E 1000.000,N 2000.000,EL 100.000,--", "OC,OPB01,E 0.000,N 0.000,EL 0.000,--", "LS,HI1.600,HR1.500", "BK,OPB01,BPB02,BS0,BC90.0000,--",
                      "LS,HI1.600,HR1.500", "SS,OPB01,FP101,AR100,ZE90.0000,SD10.000,--MURO", "LS,HI1.600,HR1.700", "SS,OPB01,FP102,AR200,ZE95.0000,SD20.000,--MURO"}, Exportado("campo.txt"))
    End Sub

    ''' <summary>With a regional decimal comma the window takes spaces, and refuses commas.</summary>
    <Fact>
    Public Sub ComaDecimalRegional_SoloSeparadoPorEspacios()
        ComaDecimalRegional()
        Dim Ruta = Importar("obra.gsi", P1)

        ' Choosing commas is refused with a message.
        Dim Mensajes = Pulsar("OpcionSeparadoComas")
        Convertir(TiposFormatos.GSI_16, Ruta)

        Assert.Equal({"La configuracion regional actual no permite datos separados por comas"}, Mensajes)
        ' Fields are separated by spaces, and decimals use the regional comma.
        Assert.Equal({"P1 1,000 2,000 3,000"}, Exportado("obra.txt"))
    End Sub

End Class
