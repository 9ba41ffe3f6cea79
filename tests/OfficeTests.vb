' Cada prueba usa su propia versión de producto: el registro (MONO_REGISTRY_PATH) se comparte.
Public Class OfficeTests

    Private ReadOnly Licencias As New Office

    <Fact>
    Public Sub GCl_DaCuatroBloquesDeCuatroCaracteres()
        ' Expects four dash-separated blocks of uppercase letters or digits.
        Assert.Matches("^[0-9A-Z]{4}-[0-9A-Z]{4}-[0-9A-Z]{4}-[0-9A-Z]{4}$", Licencias.GCl("2010", "4711", "8325"))
    End Sub

    <Fact>
    Public Sub GCl_DaVacioConVersionOAleatorioDeOtraLongitudOSinLicencia()
        ' Wrong version or random-part length, or an empty licence, must each yield an empty key.
        Assert.Equal("", Licencias.GCl("201", "4711", "8325"))
        Assert.Equal("", Licencias.GCl("20100", "4711", "8325"))
        Assert.Equal("", Licencias.GCl("2010", "4711", "832"))
        Assert.Equal("", Licencias.GCl("2010", "", "8325"))
    End Sub

    <Fact>
    Public Sub ReLi_ConLaClaveDeGCl_ActivaSoloEseProducto()
        ' La "d" de la licencia tiene código 100: se guarda y se lee con tres cifras.
        Dim Clave As String = Licencias.GCl("3010", "47d1", "8325")
        ' Checked first so the later true comes from ReLi, not leftover registry state.
        Assert.False(Licencias.BusAcPro("3010"))
        Assert.True(Licencias.ReLi("3010", "47d1", "8325", Clave))
        Assert.True(Licencias.BusAcPro("3010"))
        ' A neighbouring version stays inactive, so activation is per version.
        Assert.False(Licencias.BusAcPro("3011"))
    End Sub

    <Fact>
    Public Sub ReLi_ConClaveErronea_NoActiva()
        Dim Clave As String = Licencias.GCl("4010", "4711", "8325")
        ' Changing only the random part to 8326 must reject the key and leave nothing activated.
        Assert.False(Licencias.ReLi("4010", "4711", "8326", Clave))
        Assert.False(Licencias.BusAcPro("4010"))
    End Sub

    <Fact>
    Public Sub BusAcPro_FalsoConVersionDeOtraLongitud()
        ' Expects false with nothing registered.
        Assert.False(Licencias.BusAcPro("501"))
    End Sub

End Class
