' One test for each kind of lookup, then the rules that the lookups rest on, on a SQLite
' database made from src/esquema.sql with the rows that each test inserts.
Imports System.Globalization
Imports System.IO
Imports Listados_Caja_Ventas
Imports Xunit

''' <summary>
''' Each test calls Base for a fresh in-memory database, so no rows carry over from one test to
''' another and tests may run in any order.
''' </summary>
Public Class PrincipalTests

    ''' <summary>
    ''' Loads the schema, then runs each insert as its own GrabacionBD call in the given order. A
    ''' failing insert throws before any assertion. With no arguments every table stays empty, which
    ''' the default-value tests need.
    ''' </summary>
    Private Shared Function Base(ParamArray filas As String()) As UtilidadesNet.ConexionNet
        Dim bd As New UtilidadesNet.ConexionNet(":memory:")
        bd.GrabacionBD(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "esquema.sql")))
        For Each fila In filas
            bd.GrabacionBD(fila)
        Next
        Return bd
    End Function

    ''' <summary>
    ''' Holds client 9, invoice 40 pointing at client 9 for the lookups by invoice number, and
    ''' employees 4 and 7. Tests take the whole array or only Clientes(2), the employees.
    ''' </summary>
    Private Shared ReadOnly Clientes As String() = {
        "insert into clientes values (9, 'Ana', 'Ruiz', '123A', '911', '600', 'Soria')",
        "insert into cabecera_factura (numero, cliente) values (40, 9)",
        "insert into empleados values (4, 'Ana', 'Ruiz'), (7, 'Luis', 'Gil')"}

    <Fact> Public Sub SeccionDeUnItemYDeUnCodigo()
        ' Inserts without column names follow the column order in esquema.sql. Here item 12 points
        ' at section 1, so tipo "S" and the direct code lookup both give "Peluqueria".
        Dim bd = Base("insert into seccion (codigo, nombre) values (1, 'Peluqueria')", "insert into Servicios values (12, 1)")
        Assert.Equal("Peluqueria", ObtenerSeccionxItem(bd, 12, "S"))
        Assert.Equal("Peluqueria", ObtenerSeccionxCodigo(bd, 1))
    End Sub

    <Fact> Public Sub NombreYCodigoDeLaFamilia()
        Dim bd = Base("insert into seccion (codigo, nombre) values (1, 'Bebidas')", "insert into Productos (codigo, seccion) values (20, 1)")
        Dim codFamilia As String = ""
        ' codFamilia is filled by reference with the section code as text, "1", besides the
        ' returned name.
        Assert.Equal("Bebidas", obtenerNomFamilia(bd, "20", codFamilia))
        Assert.Equal("1", codFamilia)
    End Sub

    <Fact> Public Sub CostesYPrecios()
        Dim bd = Base("insert into Productos values (20, 1, 3.5, 6)", "insert into productostextil values (20, 'M', 4)",
                      "insert into seccion values (2, 'Menu', 8, 15)")
        Dim coste, precio As Double
        Assert.Equal(3.5, obtenerCosteProdxCodigo(bd, 20))
        ' Size "-1" falls back to the base product cost, 3.5, while "M" takes the textile row's
        ' cost, 4.
        Assert.Equal(3.5, obtenerCosteProdxCodigo_textil(bd, 20, "-1"))
        Assert.Equal(4.0, obtenerCosteProdxCodigo_textil(bd, 20, "M"))
        dObtenercoste(bd, "20", coste, precio)
        Assert.Equal({3.5, 6.0}, {coste, precio})
        ' Menu 2 returns its cost, 8, and sets precio by reference to 15, replacing the 6 left by
        ' dObtenercoste.
        Assert.Equal(8.0, dObtenercosteMenu(bd, "2", precio))
        Assert.Equal(15.0, precio)
    End Sub

    <Fact> Public Sub NombreDeLaFormaDePago()
        Assert.Equal("Tarjeta", obtenerNomFormaPagoXCodigo(Base("insert into formapago values (1, 'Tarjeta')"), 1))
    End Sub

    <Fact> Public Sub SesionesDeUnBono()
        Assert.Equal(10, ObtenerNumSesionesBono(Base("insert into cabecera_Bonos values (30, 10)"), 30))
    End Sub

    <Fact> Public Sub ValeDeDescuentoAplicado()
        Assert.True(ValeDescuentoAplicado(Base("insert into Vales_descuento values (30)"), 30))
    End Sub

    <Fact> Public Sub EmpleadosDeUnaVentaCompartida()
        Dim bd = Base(Clientes(2), "insert into ventas_compartidas values (100, 1, 'S', 7), (100, 1, 'S', 4), (100, 2, 'S', 4)")
        Dim nombres As String = ""
        Assert.Equal("Ana R,Luis G", ObtenerEmpleadosVentaCompartida(bd, 100, 1, "S"))
        Assert.Equal("4,7", ObtenerCodigoEmpleadosVentaCompartida(bd, 100, 1, "S", nombres))
        Assert.Equal("Ana Ruiz,Luis Gil", nombres)
    End Sub

    <Fact> Public Sub CuentaCompartida()
        ' Waiter 2 appears twice but is named once in the expected text. The caller's own waiter,
        ' 1 "Eva", leads the message.
        Dim bd = Base("insert into detalle_factura (num_factura, codCamarero, nombreCamarero) values (50, 1, 'Eva'), (50, 2, 'Pau'), (50, 2, 'Pau')")
        Dim nombre As String = ""
        Assert.True(EsCuentaCompartida(bd, 50, 1, "Eva", nombre))
        Assert.Equal("Venta Compartida entre Eva / Pau", nombre)
    End Sub

    <Fact> Public Sub Deudas()
        ' Payment 70 has two installments, 10 + 5 = 15, and the later date, 2024-04-02, is the
        ' last payment.
        Dim bd = Base("insert into cabecera_pago values (60, 25.5)",
                      "insert into detalle_factura (num_factura, producto, tienda) values (60, 'Corte', 'Centro'), (60, 'Tinte', 'Norte')",
                      "insert into detalle_pago values (70, 10, '2024-03-01'), (70, 5, '2024-04-02')")
        Dim importe As Double
        Assert.True(tiene_deuda(bd, 60, importe))
        Assert.Equal(25.5, importe)
        ' An empty filter joins every product of invoice 60 with " / ". "tro" matches only the
        ' store "Centro", so only "Corte" remains.
        Assert.Equal("Corte / Tinte", obtenerDescripcionDeudaxNumFac(bd, 60, ""))
        Assert.Equal("Corte", obtenerDescripcionDeudaxNumFac(bd, 60, "tro"))
        Assert.Equal(15.0, obtenerTotalPagadoDeudaxNumPago(bd, 70))
        Assert.Equal(New Date(2024, 4, 2), obtenerUltimoPagoxNumPago(bd, 70))
    End Sub

    <Fact> Public Sub ImporteDeUnAbono()
        Dim bd = Base("insert into cabecera_abono values (5, 80)", "insert into detalle_abono values (5, 12, 9.5), (5, 13, 2)")
        Assert.Equal(9.5, ImporteAbono(bd, 80, 12))
    End Sub

    ' Only "SI" permits; a missing row keeps True.
    <Fact> Public Sub PermiteListadoVariosDias()
        Assert.False(ObtenerPermiteListadoVariosDias(Base("insert into relaciones_Fijas values ('PermiteListadoVariosDias', 'NO')")))
        Assert.True(ObtenerPermiteListadoVariosDias(Base("insert into relaciones_Fijas values ('PermiteListadoVariosDias', 'SI')")))
        Assert.True(ObtenerPermiteListadoVariosDias(Base()))
    End Sub

    <Fact> Public Sub TraduceUnCaption()
        Assert.Equal("Hello", traducirTexto(Base("insert into traducciones values (1, 'Hola', 'Hello')"), "Hola"))
    End Sub

    <Fact> Public Sub Iniciales()
        ' The expected value keeps the first word, cuts the second and third to an initial and a
        ' period, and drops the fourth.
        Assert.Equal("Ana M. R.", ObtenerIniciales("Ana Maria Ruiz Gil"))
    End Sub

    <Fact> Public Sub DatosDelCliente()
        Dim bd = Base(Clientes)
        Dim tlf As String = "", tlf2 As String = "", nif As String = "", codigo As String = ""
        LocalizarCliente(bd, 9, tlf)
        Assert.Equal("911", tlf)
        ' The invoice number, passed as text, leads through cabecera_factura to client 9's phone.
        Assert.Equal("911", ObtenerTlfCli(bd, "40"))
        Assert.Equal("Soria", ObtenerNomTlfYPobxCodigo(bd, 9, tlf, tlf2))
        Assert.Equal({"911", "600"}, {tlf, tlf2})
        Assert.Equal("Ana Ruiz", ObtenerNomClienteYCodigoxCodigo(bd, 9, codigo))
        Assert.Equal("Ana Ruiz", ObtenerNomClienteYNIFxCodigo(bd, 9, nif))
        Assert.Equal("123A", nif)
    End Sub

    <Fact> Public Sub NombreDeLaZona()
        Assert.Equal("Terraza", obtenerNombreZona(Base("insert into salones values (3, 'Terraza')"), "3"))
    End Sub

    <Fact> Public Sub Repartidor()
        Assert.Equal("Ana Ruiz", cLocalizarRepartidor(Base(Clientes(2)), 4))
    End Sub

    ' Codes 3 and 4 have fixed names, whatever the table holds.
    <Fact> Public Sub NombreDeLaPromocion()
        Dim bd = Base("insert into promociones values (1, '2x1'), (3, 'Otra')")
        Assert.Equal("2x1", obtenerNomPromocion(bd, 1))
        Assert.Equal("Descuento x Porcentaje", obtenerNomPromocion(bd, 3))
        Assert.Equal("Unidades x Importe", obtenerNomPromocion(bd, 4))
    End Sub

    <Fact> Public Sub DatosDeUnPedido()
        ' Invoice 40 exists in cabecera_factura and reports "Cobrada"; 41 exists only in
        ' cabecera_factura_temp and reports "Abierta". Date text in the form yyyy-MM-dd HH:mm:ss
        ' comes back as the matching Date.
        Dim bd = Base("insert into cabecera_factura values (40, 9, 'Eva', '2024-05-01 13:30:00', 22.5)",
                      "insert into cabecera_factura_temp values (41, 'Pau', '2024-05-01 14:00:00', 8)")
        Dim camarero As String = "", hora As Date, total As Double, estado As String = ""
        ObtenerDatosPedido(bd, True, "40", camarero, hora, total, estado)
        Assert.Equal(("Eva", New Date(2024, 5, 1, 13, 30, 0), 22.5, "Cobrada"), (camarero, hora, total, estado))
        ObtenerDatosPedido(bd, False, "41", camarero, hora, total, estado)
        Assert.Equal(("Pau", 8.0, "Abierta"), (camarero, total, estado))
    End Sub

    <Fact> Public Sub NombreDelMes()
        ' The expected name comes from the current culture, so the test holds under any locale.
        Assert.Equal(CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(3), ObtenerNombreMesXNumero(3))
    End Sub

    <Fact> Public Sub DescuentoDeUnaVenta()
        ' Only the codigo -99 rows count: their prices -5 and -2.5 give a discount of 7.5 as a
        ' positive number, and the 30 row is ignored.
        Dim bd = Base("insert into detalle_factura (num_factura, codigo, precio) values (100, -99, -5), (100, -99, -2.5), (100, 12, 30)")
        Assert.Equal(7.5, obtenerDescuentoXNumero(bd, 100))
    End Sub

    ''' <summary>
    ''' Code 5 is present in four tables, each pointing at a different section. The tipo picks the
    ''' table: P Productos, CPSPA Servicios, CBF Familias, PSPA Cabecera_pack_spa.
    ''' </summary>
    <Theory>
    <InlineData("P", "Bebidas")>
    <InlineData("CPSPA", "Peluqueria")>
    <InlineData("CBF", "Cocina")>
    <InlineData("PSPA", "Spa")>
    Public Sub SeccionSegunElTipoDeVenta(tipo As String, seccion As String)
        Dim bd = Base("insert into seccion (codigo, nombre) values (1, 'Bebidas'), (2, 'Peluqueria'), (3, 'Cocina'), (4, 'Spa')",
                      "insert into Productos (codigo, seccion) values (5, 1)", "insert into Servicios values (5, 2)",
                      "insert into Familias values (5, 3)", "insert into Cabecera_pack_spa values (5, 4)")
        Assert.Equal(seccion, ObtenerSeccionxItem(bd, 5, tipo))
    End Sub

    ''' <summary>
    ''' With empty tables the defaults are "Cliente Generico", phone "-1", 2000-01-01, zero amounts,
    ''' False and empty text; nif is cleared even though it started as "x".
    ''' </summary>
    <Fact> Public Sub SinFilasDevuelvenLosValoresPorDefecto()
        Dim bd = Base()
        Dim tlf As String = "", nif As String = "x", codigo As String = ""
        Assert.Equal("Cliente Generico", ObtenerNomClienteYNIFxCodigo(bd, 9, nif))
        Assert.Equal("", nif)
        Assert.Equal("Cliente Generico", ObtenerNomClienteYCodigoxCodigo(bd, 9, codigo))
        LocalizarCliente(bd, 9, tlf)
        Assert.Equal("-1", tlf)
        Assert.Equal("", ObtenerTlfCli(bd, "40"))
        Assert.Equal("No se ha elegido repartidor", cLocalizarRepartidor(bd, 4))
        Assert.Equal(New Date(2000, 1, 1), obtenerUltimoPagoxNumPago(bd, 70))
        Assert.Equal(0.0, obtenerTotalPagadoDeudaxNumPago(bd, 70))
        Assert.Equal(0.0, obtenerDescuentoXNumero(bd, 100))
        Assert.Equal(0, ObtenerNumSesionesBono(bd, 30))
        Assert.False(ValeDescuentoAplicado(bd, 30))
        Assert.Equal("", obtenerDescripcionDeudaxNumFac(bd, 60, ""))
        Assert.Equal("", ObtenerSeccionxItem(bd, 12, "S"))
    End Sub

    ''' <summary>
    ''' When nothing is found, importe, codFamilia, coste, precio and nombre keep their old values,
    ''' while nombres, tlf1 and tlf2 are cleared. A caller must not rely on one rule for every
    ''' by-reference argument.
    ''' </summary>
    <Fact> Public Sub ValoresPorReferenciaIntactosOBorrados()
        Dim bd = Base("insert into detalle_factura (num_factura, codCamarero, nombreCamarero) values (50, 1, 'Eva')")
        Dim importe As Double = 99, coste As Double = 1, precio As Double = 2
        Dim codFamilia As String = "x", nombre As String = "x", nombres As String = "x", tlf1 As String = "x", tlf2 As String = "x"
        Assert.False(tiene_deuda(bd, 60, importe))
        Assert.Equal(99.0, importe)
        obtenerNomFamilia(bd, "20", codFamilia)
        Assert.Equal("x", codFamilia)
        dObtenercoste(bd, "20", coste, precio)
        Assert.Equal({1.0, 2.0}, {coste, precio})
        Assert.Equal(0.0, dObtenercosteMenu(bd, "2", precio))
        Assert.Equal(2.0, precio)
        ' Invoice 50 has a single waiter, so it is not shared and nombre is left as it was.
        Assert.False(EsCuentaCompartida(bd, 50, 1, "Eva", nombre))
        Assert.Equal("x", nombre)
        Assert.Equal("-1", ObtenerCodigoEmpleadosVentaCompartida(bd, 100, 1, "S", nombres))
        Assert.Equal("", nombres)
        Assert.Equal("", ObtenerNomTlfYPobxCodigo(bd, 0, tlf1, tlf2))
        Assert.Equal({"", ""}, {tlf1, tlf2})
    End Sub

    <Fact> Public Sub PedidoAnuladoOInexistente()
        ' A row only in cabecera_factura_anulaciones reports "Eliminada".
        Dim bd = Base("insert into cabecera_factura_anulaciones values (42, 'Eva', '2024-05-01 13:30:00', 12)")
        Dim camarero As String = "", hora As Date, total As Double, estado As String = ""
        ObtenerDatosPedido(bd, True, "42", camarero, hora, total, estado)
        Assert.Equal(("Eva", 12.0, "Eliminada"), (camarero, total, estado))
        ' Invoice 43 is in no table, yet every output is still overwritten: empty waiter,
        ' 2000-01-01, 0 and "Abierta".
        ObtenerDatosPedido(bd, False, "43", camarero, hora, total, estado)
        Assert.Equal(("", New Date(2000, 1, 1), 0.0, "Abierta"), (camarero, hora, total, estado))
    End Sub

    <Fact> Public Sub UnCaptionNuevoSeRegistraUnaVez()
        ' An unknown caption comes back unchanged and is stored once with the next identifier, 41
        ' + 1 = 42; the second call finds it and adds no row.
        Dim bd = Base("insert into traducciones values (41, 'Hola', 'Hello')")
        Assert.Equal("Adios", traducirTexto(bd, "Adios"))
        Assert.Equal("Adios", traducirTexto(bd, "Adios"))
        ' SQLite returns count and max as 64-bit integers, so the expected values are the Long
        ' literals 1L and 42L.
        Dim filas = bd.ConsultaBD("select count(*) as n, max(identificador) as id from traducciones where caption = 'Adios'")
        filas.Read()
        Assert.Equal({1L, 42L}, {filas("n"), filas("id")})
    End Sub

End Class
