' Creates a SQLite database in memory from src/esquema.sql, inserts a few rows and prints what
' some of the report lookups return for them.
Imports System.IO
Imports Listados_Caja_Ventas.Principal

Module Ejemplo
    Sub Main()
        ' The database lives only as long as this connection, and each new ConexionNet(":memory:")
        ' starts empty, so the schema must be loaded before any insert.
        Dim bd As New UtilidadesNet.ConexionNet(":memory:")
        ' esquema.sql is read from the program's base directory, so it has to sit next to the
        ' built executable.
        bd.GrabacionBD(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "esquema.sql")))
        bd.GrabacionBD("insert into seccion (codigo, nombre) values (1, 'Peluqueria');" _
                       & "insert into Servicios (codigo, seccion) values (12, 1);" _
                       & "insert into empleados (codigo, nombre, apellidos) values (4, 'Ana', 'Ruiz'), (7, 'Luis', 'Gil');" _
                       & "insert into ventas_compartidas values (100, 1, 'S', 4), (100, 1, 'S', 7);" _
                       & "insert into detalle_factura (num_factura, codigo, precio) values (100, -99, -5), (100, -99, -2.5)")
        Dim nombres As String = ""
        Console.WriteLine("Seccion del servicio 12: " & ObtenerSeccionxItem(bd, 12, "S"))
        ' VB evaluates & left to right, so the call fills nombres before the trailing nombres is
        ' read and the names print.
        Console.WriteLine("Empleados de la venta 100: " & ObtenerCodigoEmpleadosVentaCompartida(bd, 100, 1, "S", nombres) & " = " & nombres)
        Console.WriteLine("Descuento de la venta 100: " & obtenerDescuentoXNumero(bd, 100))
        ' No clientes row is inserted, so the empty-table test's default, "Cliente Generico", is
        ' what prints.
        Console.WriteLine("Cliente 9: " & ObtenerNomClienteYNIFxCodigo(bd, 9, ""))
        Console.WriteLine("Iniciales: " & ObtenerIniciales("Ana Maria Ruiz Gil"))
    End Sub
End Module
