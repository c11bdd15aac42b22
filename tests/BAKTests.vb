''' <summary>
''' Runs the BAK_ALL conversion through the window and checks what it writes to the export folder. A
''' GPS list from a BAK file is joined by time with the antenna records of an ALL file, and the
''' results are written as lists and a DXF. BAK writes the comma-separated list. Registro builds one
''' six-line ALL record, whose last line holds the coordinates.
''' </summary>
Public Class BAKTests
    Inherits PruebaVentana

    ''' <summary>
    ''' Two rows name P1 and one names P2, which has an empty code. The last field of each row is
    ''' the date and time that the ALL records are matched on.
    ''' </summary>
    Private Function BAK() As String
        Return Importar("gps.bak",
            "1,[POINT],x,P1,x,x,x,x,MURO,x,x,x,x,x,x,x,x,2004-11-02 16:18:42",
            "2,[POINT],x,P1,x,x,x,x,MURO,x,x,x,x,x,x,x,x,2004-11-02 16:20:00",
            "3,[POINT],x,P2,x,x,x,x,,x,x,x,x,x,x,x,x,2004-11-02 16:25:00")
    End Function

    Private Shared Function Registro(ByVal Hora As String, ByVal X As String, ByVal Y As String) As String()
        Return {"Name: P " & " 2004-11-02   " & Hora, "High of Antenna 1.800", "X: a", "X: b", "X: c", "X: " & X & "   Y: " & Y & " H: 50.000 q fixed L1-abc"}
    End Function

    ''' <summary>
    ''' With a regional decimal comma (so spaces chosen), the lists are still comma-joined with "."
    ''' decimals, and the DXF is made from _CC.txt.
    ''' </summary>
    <Fact>
    Public Sub BAK_ALL_AsociaPromediaYEscribeElDXF()
        ComaDecimalRegional()
        Dim Ruta = BAK()
        ' The two P1 records differ by 0.010 in X and 0.020 in Y, so their averages are 4000.005
        ' and 300.010.
        Dim ALL = Importar("gps.all", Registro("16:18:42", "4000.000", "300.000").Concat(Registro("16:20:00", "4000.010", "300.020")).Concat(Registro("16:25:00", "4100.000", "400.000")).ToArray())

        Dim Mensajes = Convertir(TiposFormatos.BAK_ALL, Ruta, ALL)

        ' The value written after Y: comes first and X second, and P2's empty code comes out as
        ' SIN.
        Assert.Equal({"P1,300.010,4000.005,50.000,MURO", "P2,400.000,4100.000,50.000,SIN"}, Exportado("gps_CC.txt"))
        Assert.Equal({"P1,300.010,4000.005,50.000", "P2,400.000,4100.000,50.000"}, Exportado("gps_SC.txt"))
        ' abc is what follows L1- in the coordinate line, fixed is the word after q, and 1.800 is
        ' the antenna height.
        Assert.Equal({"P1,300.010,4000.005,50.000,MURO,abc,fixed,1.800", "P2,400.000,4100.000,50.000,SIN,abc,fixed,1.800"}, Exportado("gps_CC_Anexo.txt"))
        Assert.Equal(2, Exportado("gps_CC.dxf").Count(Function(L) L = "POINT"))
        ' The first point entity starts at the sixth line, on layer MURO, with the averages
        ' written without trailing zeros.
        Assert.Equal({"POINT", "  8", "MURO", " 10", "300.01", " 20", "4000.005", " 30", "50"}, Exportado("gps_CC.dxf").Skip(5).Take(9))
        Assert.StartsWith("Se han creado los siguientes archivos : ", Mensajes.Last())
    End Sub

    <Fact>
    Public Sub BAK_ALL_CabeceraMalFormada_MuestraLaCabecera()
        Dim Ruta = BAK()
        ' This header has a date but no time.
        Dim ALL = Importar("gps.all", "Name: P1 2004-11-02")

        Dim Mensajes = Convertir(TiposFormatos.BAK_ALL, Ruta, ALL)

        Assert.Contains("Error de formato en la linea Name: P1 2004-11-02", Mensajes)
    End Sub

End Class
