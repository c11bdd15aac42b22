''' <summary>
''' Checks that the DXF import button copies the chosen file to the export folder, and that
''' answering No to overwriting keeps the earlier copy.
''' </summary>
Public Class ImportarTests
    Inherits PruebaVentana

    <Fact>
    Public Sub BotonDXF_CopiaAlDirectorioDeExportacion_SinSobrescribirAlContestarNo()
        Dim Ruta = Importar("plano.dxf", "primero")

        Dim Mensajes = Pulsar("BotonImportDXF", Ruta)
        IO.File.WriteAllText(Ruta, "segundo")
        Dim MensajesNo = Pulsar("BotonImportDXF", Ruta, MsgBoxResult.No)

        Assert.StartsWith("Importacion correcta en ", Mensajes.Single())
        Assert.Equal("NO se ha realizado la importacion correctamente", MensajesNo.Last())
        Assert.Equal({"primero"}, Exportado("plano.dxf"))
    End Sub

End Class
