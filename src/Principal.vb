' Shared state and read-only lookup helpers for the cash and sales reports, plus one write path
' that registers untranslated captions. Each lookup builds a SQL string by concatenating its
' arguments, doubling single quotes in text values, runs it through bd.ConsultaBD and reads the
' first row, or loops over every row, falling back to a default when nothing matches. Several
' helpers return extra values through ByRef parameters, and some of those are left untouched when
' no row is found. traducirTexto calls añadirCaptionTraducciones when a caption is missing, so a
' later call finds that row. The module-level fields hold connections, company data and display
' settings; none of the functions here assign them.
Imports System.Data.OleDb

''' <summary>
''' As a Module, every field and function below is shared and can be called without qualification
''' from anywhere in the Listados_Caja_Ventas namespace.
''' </summary>
Module Principal

#Region "Declaraciones de Variables Públicas, de Transferencia o globales"

    '' Conexion con BBDD de la aplicacion
    Friend con As OleDbConnection

    '' Conexion con BBDD de CajaInformes
    Friend conexionInformes As OleDbConnection

    '' variables para colocar botones,imagenes,frames
    Friend tam As UtilidadesNet.RedimensionarNet

    Friend col As UtilidadesNet.ColorearNet

    ''Idenficador del Disco duro para proteger la instalación
    Friend disco_num As String

    '' Identificador del procesador para proteger la instalación.
    Friend procesador As String

    '' Idioma de la aplicación
    Friend idioma As String

    ''Nombre de la Empresa
    Friend Emp_Nombre As String = ""

    ''Dirección de la Empresa
    Friend Emp_Dir As String = ""

    '' Símbolo de la moneda
    Public Emp_Simbolo As String = ""

    '' Identificador del terminal
    Friend Idterminal As String

    '' Tipo de programa
    Friend tipo_programa As String

    '' Traductor para el idioma correspondiente
    Friend traductor As UtilidadesNet.IdiomasNet

    Friend colorMarcoBoton As Color
    Friend colorletralabel As Color
    Friend posicionEspera As Point
    Friend tamañoEspera As Size
    ''' <summary>
    ''' Defaults to False; nothing in this module reads or changes it.
    ''' </summary>
    Friend migracion As Boolean = False
    ''' <summary>
    ''' Starts as True, the same fallback that ObtenerPermiteListadoVariosDias returns when the
    ''' setting row is missing or null.
    ''' </summary>
    Friend PermiteListadoVariosDias As Boolean = True
    ''' <summary>
    ''' Defaults to two decimal places.
    ''' </summary>
    Friend numDecimales As Integer = 2


    '' Modo de utilizar la tab de la caja en las ventas. Por defecto a '0'
    Public modoCaja As Integer
    ''' <summary>
    ''' Fast and Normal are the two named values for modoCaja; an unassigned modoCaja is 0, which
    ''' equals Normal.
    ''' </summary>
    Public Const Fast As Integer = 1
    Public Const Normal As Integer = 0
#End Region

#Region "Declaraciones de Arrays Públicos"

#End Region

#Region "Declaraciones de Constantes Públicas"


#End Region

#Region "Declaraciones de Funciones Públicas"

    'fUNCIONES RHfast

    '*************************************************************************************
    '* Devolver el nombre de la Sección del Item relacionado     pasado como parámetro
    '*
    '* Creada:       06-Abr-2010
    ' modificada:     25-5-2010
    ' marzo 2012 no contemplaban el tipo CPSPA
    '
    '*************************************************************************************
    Friend Function ObtenerSeccionxItem(bd As UtilidadesNet.ConexionNet, codigo As Long, tipo_venta As String) As String
        Dim rsSeccion As OleDbDataReader
        Dim nombreSeccion As String = ""
        Dim tabla As String = ""
        Dim sSQL As String
        ' Maps the sale type to the table holding the item's section, e.g. "CB" with codigo 12
        ' joins seccion to Servicios where Servicios.codigo = 12. Types not listed here leave
        ' tabla as "".
        Select Case tipo_venta
            Case "P"
                tabla = "Productos"
            Case "S", "B", "SF", "CB", "CSF", "CPSPA"
                tabla = "Servicios"
            Case "BF", "F", "CBF"
                tabla = "Familias"
            Case "PSPA"
                tabla = "Cabecera_pack_spa"
        End Select
        sSQL = "Select Seccion.Nombre " _
               & "  from seccion inner join " & tabla _
               & " on seccion.codigo = " & tabla & ".seccion " _
               & " where " & tabla & ".codigo = " & codigo
        rsSeccion = bd.ConsultaBD(sSQL)
        ' Only the first matching row is used; no match returns "".
        If rsSeccion.Read Then nombreSeccion = rsSeccion("nombre")
        rsSeccion.Close()
        Return nombreSeccion
    End Function

    '*********************************************************************************************
    ' +++++++++++++   FUNCIONES DE ACCESO A BBDD SI SE USAN VARIAS VECES   ++++++++++++++++++++++
    ' FUNCIONES DE ACCESO A BBDD SI SE USAN VARIAS VECES
    '*********************************************************************************************
    '11-2019

    Friend Function obtenerCosteProdxCodigo_textil(bd As UtilidadesNet.ConexionNet, codProducto As Long, codprodTextil As String) As Double
        Dim coste As Double = 0
        Dim rsCoste As OleDbDataReader
        Dim sSQL As String
        sSQL = "Select coste from productos where codigo = " & codProducto
        ' The value "-1" means no textile variant, so the plain productos cost is used; any other
        ' value switches to productostextil, keyed by parent code plus child code.
        If codprodTextil <> "-1" Then
            sSQL = "Select coste from productostextil where codigopadre = " & codProducto & " and codigohijo = '" & Replace(codprodTextil, "'", "''") & "'"
        End If


        rsCoste = bd.ConsultaBD(sSQL)
        ' Returns 0 when neither query finds a row.
        If rsCoste.Read Then coste = rsCoste("coste")
        rsCoste.Close()
        Return coste
    End Function

    Friend Function obtenerNomFormaPagoXCodigo(bd As UtilidadesNet.ConexionNet, codigo As Long) As String
        Dim rsNomFormaPago As OleDbDataReader
        Dim sSQL As String
        Dim nombre As String = ""

        sSQL = "Select nombre from formapago where codigo = " & codigo
        rsNomFormaPago = bd.ConsultaBD(sSQL)
        If rsNomFormaPago.Read Then
            ' A null name becomes "" rather than DBNull, so callers always receive a String.
            nombre = IIf(IsDBNull(rsNomFormaPago("nombre")), "", rsNomFormaPago("nombre"))
        End If
        rsNomFormaPago.Close()
        obtenerNomFormaPagoXCodigo = nombre
    End Function

    Friend Function ObtenerNumSesionesBono(bd As UtilidadesNet.ConexionNet, numfactura As Long) As Integer
        Dim rsSesiones As OleDbDataReader
        Dim numero As Integer = 0
        Dim sSQL As String

        sSQL = "Select num_sesiones from cabecera_Bonos where num_factura= " & numfactura
        rsSesiones = bd.ConsultaBD(sSQL)
        ' Takes num_sesiones from the first bonus header for the invoice, or 0 when the invoice
        ' has none.
        If rsSesiones.Read Then numero = rsSesiones("num_sesiones")
        rsSesiones.Close()
        Return numero

    End Function

    Friend Function ValeDescuentoAplicado(bd As UtilidadesNet.ConexionNet, numFactura As Long) As Boolean
        Dim rsVales As OleDbDataReader
        Dim sSQL As String
        Dim aplicado As Boolean = False

        sSQL = "Select num_factura_aplicado from Vales_descuento where num_factura_aplicado = " & numFactura
        rsVales = bd.ConsultaBD(sSQL)
        ' Reports True when at least one voucher row records this invoice as the one it was
        ' applied to; the values read are not used.
        If rsVales.Read Then aplicado = True
        rsVales.Close()
        Return aplicado
    End Function

    Friend Function ObtenerEmpleadosVentaCompartida(bd As UtilidadesNet.ConexionNet, numFactura As Long, codDetalle As Long, tipo_venta As String) As String
        Dim rsEmp As OleDbDataReader
        Dim nombres As String = ""
        Dim sSQL As String

        sSQL = "Select nombre, apellidos  " _
               & "  from ventas_compartidas inner join empleados" _
               & " on ventas_compartidas.cod_empleado = empleados.codigo" _
               & " where num_factura = " & numFactura _
               & "   and cod_detalle = " & codDetalle _
               & "   and tipo_venta = '" & Replace(tipo_venta, "'", "''") & "' " _
               & " order by nombre"
        rsEmp = bd.ConsultaBD(sSQL)
        While rsEmp.Read
            ' Each employee adds the name, a space, the first letter of the surname and a comma;
            ' for example, nombre X with apellidos Yz gives "X Y,". A null surname adds no letter.
            nombres = nombres & rsEmp("nombre") & " " & Left(IIf(IsDBNull(rsEmp("apellidos")), "", rsEmp("apellidos")), 1) & ","
        End While
        rsEmp.Close()
        ' Removes the trailing comma, so two employees give "X Y,W Z" and no rows give "".
        If nombres.Length > 0 Then nombres = nombres.Substring(0, nombres.Length - 1)

        Return nombres
    End Function

    Friend Function ObtenerCodigoEmpleadosVentaCompartida(bd As UtilidadesNet.ConexionNet, numFactura As Long, codDetalle As Long, tipo_venta As String, ByRef cadenaNombres As String) As String
        Dim rsEmp As OleDbDataReader
        Dim codigos As String = ""
        Dim sSQL As String
        ' Cleared before the query so the caller never sees names left over from an earlier call.
        cadenaNombres = ""

        sSQL = "Select cod_empleado, empleados.nombre & ' ' & empleados.apellidos as nomEmpleado  " _
               & "  from ventas_compartidas inner join empleados" _
               & " on empleados.codigo = ventas_compartidas.cod_empleado" _
               & " where num_factura = " & numFactura _
               & "   and cod_detalle = " & codDetalle _
               & "   and tipo_venta = '" & Replace(tipo_venta, "'", "''") & "' " _
               & " order by ventas_compartidas.cod_empleado"

        ' Rows are ordered by employee code, so the Nth code and the Nth name in the two strings
        ' belong to the same employee.
        rsEmp = bd.ConsultaBD(sSQL)
        While rsEmp.Read
            ' Each value is prefixed with a comma; Mid(...,2) then removes the first one, e.g.
            ' ",4,7" becomes "4,7".
            codigos = codigos & "," & rsEmp("cod_empleado")
            cadenaNombres = cadenaNombres & "," & rsEmp("nomEmpleado")
        End While
        rsEmp.Close()
        If codigos.Length > 0 Then
            codigos = Mid(codigos, 2)
            cadenaNombres = Mid(cadenaNombres, 2)
        Else
            ' "-1" is returned when no employees share the line; cadenaNombres stays "" in that
            ' case.
            codigos = "-1"
        End If


        Return codigos
    End Function

    Friend Function tiene_deuda(bd As UtilidadesNet.ConexionNet, numFactura As Long, ByRef importeDeuda As Double) As Boolean
        Dim rsDeuda As OleDbDataReader
        Dim sSQL As String

        Dim deuda As Boolean = False

        sSQL = "Select importe from cabecera_pago where num_factura = " & numFactura
        rsDeuda = bd.ConsultaBD(sSQL)
        ' Any payment header for the invoice counts as a debt. importeDeuda is written only here,
        ' so with no row the caller's variable keeps its previous value.
        If rsDeuda.Read Then
            deuda = True
            importeDeuda = IIf(IsDBNull(rsDeuda("importe")), 0, rsDeuda("importe"))
        End If
        rsDeuda.Close()
        Return deuda
    End Function

    Friend Function ImporteAbono(bd As UtilidadesNet.ConexionNet, num_fac As Long, cod As Long) As Double
        Dim rsAbono As OleDbDataReader
        Dim sSQL As String
        Dim imp As Double = 0
        sSQL = "select detalle_abono.precio  " _
               & "  from cabecera_abono inner join detalle_abono" _
               & " on detalle_abono.num_abono = cabecera_abono.numero " _
               & " where detalle_abono.codigo = " & cod _
               & "   and cabecera_abono.num_factura = " & num_fac
        rsAbono = bd.ConsultaBD(sSQL)
        ' Takes the price of the first credit-note detail line that matches both the item code and
        ' the invoice; no row or a null price gives 0.
        If rsAbono.Read Then imp = IIf(IsDBNull(rsAbono("precio")), 0, rsAbono("precio"))
        rsAbono.Close()

        Return imp
    End Function

    Friend Function obtenerDescripcionDeudaxNumFac(bd As UtilidadesNet.ConexionNet, factura As Long, tiendaSel As String) As String
        Dim rsDesc As OleDbDataReader
        Dim descripcionDeuda As String = ""
        Dim sSQL As String = "Select producto  " _
                             & " from detalle_factura " _
                             & " where num_factura = " & factura
        ' LIKE '%x' matches shop values that end with the given text; an empty tiendaSel applies
        ' no shop filter.
        If tiendaSel <> "" Then sSQL += " and tienda like '%" & Replace(tiendaSel, "'", "''") & "'"
        rsDesc = bd.ConsultaBD(sSQL)
        While rsDesc.Read
            ' Each product is prefixed with " / ", so two lines build " / A / B".
            descripcionDeuda = descripcionDeuda & " / " & rsDesc("producto")
        End While
        rsDesc.Close()
        ' Mid from position 4 drops the leading three-character separator, turning " / A / B" into
        ' "A / B"; with no rows the string stays "".
        descripcionDeuda = Mid(descripcionDeuda, 4)

        Return descripcionDeuda
    End Function

    Friend Function obtenerTotalPagadoDeudaxNumPago(bd As UtilidadesNet.ConexionNet, pago As Long) As Double
        Dim rsTotal As OleDbDataReader
        Dim sSQL As String
        Dim total As Double = 0
        sSQL = "Select sum(importe) as totalPagado" _
               & " from detalle_pago" _
               & " where num_pago = " & pago
        rsTotal = bd.ConsultaBD(sSQL)
        ' SUM over no rows yields null, which becomes 0.
        If rsTotal.Read Then total = IIf(IsDBNull(rsTotal("totalPagado")), 0, rsTotal("totalPagado"))
        rsTotal.Close()
        Return total
    End Function

    Public Function obtenerUltimoPagoxNumPago(bd As UtilidadesNet.ConexionNet, pago As Long) As Date
        Dim rsFecha As OleDbDataReader
        Dim sSQL As String
        ' The fixed default date is returned when the payment has no detail rows, because MAX then
        ' yields null.
        Dim fecha As Date = CDate("1/1/2000")
        sSQL = "Select max(fecha) as ultimoPago  " _
               & " from detalle_pago  " _
               & "where num_pago = " & pago
        rsFecha = bd.ConsultaBD(sSQL)

        If rsFecha.Read Then fecha = IIf(IsDBNull(rsFecha("ultimoPago")), "1/1/2000", rsFecha("ultimoPago"))
        rsFecha.Close()
        Return fecha
    End Function

    Public Function ObtenerPermiteListadoVariosDias(ByVal bd As UtilidadesNet.ConexionNet) As Boolean

        Dim sSQL As String
        Dim rs As OleDbDataReader
        Dim correcto As Boolean = True


        ' Reads the report setting from the relaciones_Fijas row indexed
        ' 'PermiteListadoVariosDias'.
        sSQL = "Select datoa  " _
               & " from relaciones_Fijas " _
               & " where indice = 'PermiteListadoVariosDias'"
        rs = bd.ConsultaBD(sSQL)
        If rs.Read Then
            If Not IsDBNull(rs("datoa")) Then
                ' A non-null datoa gives True only when it equals "SI"; a missing row or a null
                ' value keeps the default True.
                correcto = rs("datoa") = "SI"
            End If
        End If
        rs.Close()
        Return correcto

    End Function

    Public Function traducirTexto(ByVal bd As UtilidadesNet.ConexionNet, ByVal origen As String) As String
        Dim traducido As String
        Dim rsExisteTraduccion As OleDbDataReader

        ' The input text is the fallback result whenever no usable translation exists.
        traducido = origen

        rsExisteTraduccion = bd.ConsultaBD("select traduccion from traducciones where caption like '" & Replace(origen, "'", "''") & "'")
        ' A row whose translation is null or empty still returns the original text and does not
        ' trigger an insert.
        If rsExisteTraduccion.Read Then
            If Not IsDBNull(rsExisteTraduccion("traduccion")) Then
                If rsExisteTraduccion("traduccion").ToString.Length > 0 Then
                    traducido = rsExisteTraduccion("traduccion").ToString()
                End If
            End If
        Else
            ' A caption with no row is registered without a translation, so the next lookup finds
            ' it and keeps returning the original until traduccion is filled in.
            añadirCaptionTraducciones(bd, origen)
        End If
        rsExisteTraduccion.Close()

        Return traducido
    End Function

    Private Sub añadirCaptionTraducciones(ByVal bd As UtilidadesNet.ConexionNet, ByVal origen As String)
        Dim rsMax As OleDbDataReader
        Dim maximo As Long = 1

        rsMax = bd.ConsultaBD("Select max(identificador) as maximo from traducciones")
        If rsMax.Read Then
            ' The new identifier is the current maximum plus one; for an empty table MAX is null,
            ' giving 0 + 1 = 1, and a maximum of 41 gives 42.
            maximo = IIf(IsDBNull(rsMax("maximo")), 0, rsMax("maximo")) + 1
        End If
        ' The reader is closed before the insert is sent through the same bd object.
        rsMax.Close()
        bd.GrabacionBD("Insert into traducciones (identificador,caption) values (" & maximo & ",'" & Replace(origen, "'", "''") & "')")
    End Sub

    ''' <summary>
    ''' Extraer las iniciales de los dos primeros nombres de una serie de nombres
    ''' </summary>
    ''' <param name="nombre">Cadena de nombres</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObtenerIniciales(nombre As String) As String
        ' Keeps the first word whole and adds initials of the second and third words only; "Word1
        ' Word2 Word3 Word4" becomes "Word1 W. W.". Text without a space is returned only trimmed.
        Dim resultado As String
        resultado = Trim(nombre)
        If resultado.Length > 0 Then
            If resultado.Contains(" ") Then
                Dim partes As String() = Split(resultado, " ")
                resultado = partes(0) & " "
                If partes.Count > 1 Then
                    ' Empty pieces produced by consecutive spaces add no initial, but the
                    ' separator before a third piece is still added.
                    If partes(1).Length > 0 Then resultado = resultado & partes(1).Substring(0, 1) & "."
                End If
                If partes.Count > 2 Then
                    If partes(2).Length > 0 Then resultado = resultado & " " & partes(2).Substring(0, 1) & "."
                End If
            End If
        End If
        Return resultado
    End Function

    Public Sub LocalizarCliente(ByVal bd As UtilidadesNet.ConexionNet, ByVal cod As Integer, ByRef NumTelefono As String)
        ' Obtiene los datos del cliente seleccionado
        Dim sSQL As String
        Dim rsloc As OleDbDataReader
        sSQL = "Select * from clientes where codigo = " & cod
        rsloc = bd.ConsultaBD(sSQL)
        ' Only telefono is read from the selected row; "-1" signals that no client has that code.
        If rsloc.Read Then
            NumTelefono = rsloc("telefono")
        Else
            NumTelefono = "-1"
        End If
        rsloc.Close()
    End Sub

    Public Function ObtenerTlfCli(ByVal bd As UtilidadesNet.ConexionNet, ByVal Numero As String) As String
        Dim sSQL As String
        Dim rsloc As OleDbDataReader

        ' The client is resolved through the invoice header; Val turns non-numeric text into 0,
        ' and "" is returned when no phone is found.
        sSQL = "Select telefono from clientes where codigo = (Select cliente from cabecera_factura where numero = " & Val(Numero) & ")"
        rsloc = bd.ConsultaBD(sSQL)
        If rsloc.Read Then
            ObtenerTlfCli = rsloc("telefono")
        Else
            ObtenerTlfCli = ""
        End If
        rsloc.Close()
    End Function

    Public Function obtenerNombreZona(ByVal bd As UtilidadesNet.ConexionNet, ByVal zona As String) As String
        ' Obtiene el nombre de la zona seleccionada
        Dim rsloc As OleDbDataReader
        obtenerNombreZona = ""
        ' An empty zone code returns "" without querying the database.
        If zona <> "" Then

            rsloc = bd.ConsultaBD("Select nombre from salones where codigo = " & Val(zona))
            If rsloc.Read Then
                obtenerNombreZona = rsloc("nombre")
            Else
                obtenerNombreZona = ""
            End If
            rsloc.Close()
        End If
    End Function

    Public Function cLocalizarRepartidor(ByVal bd As UtilidadesNet.ConexionNet, ByVal cod As Integer)
        'busca los datos del repartidor
        Dim sSQL As String
        Dim rsloc As OleDbDataReader
        Dim rdo As String
        ' This text is returned when no employee matches. With no declared return type the
        ' function returns Object, holding a String.
        rdo = "No se ha elegido repartidor"
        sSQL = "Select * from empleados where codigo = " & cod
        rsloc = bd.ConsultaBD(sSQL)
        If rsloc.Read Then
            rdo = rsloc("nombre") & " " & rsloc("apellidos")
        End If
        rsloc.Close()
        Return rdo
    End Function

    Public Function obtenerNomFamilia(ByVal bd As UtilidadesNet.ConexionNet, ByVal cod As String, ByRef codFamilia As String) As String
        Dim sSQL As String
        Dim rsFamilia As OleDbDataReader
        ' Returns the section name and stores the section code in codFamilia; codFamilia is left
        ' unchanged when the product is not found.
        sSQL = "Select seccion.codigo,seccion.nombre from productos,seccion where productos.codigo='" & Replace(cod, "'", "''") & "' and productos.seccion = seccion.codigo"
        obtenerNomFamilia = ""

        rsFamilia = bd.ConsultaBD(sSQL)

        If rsFamilia.Read Then
            obtenerNomFamilia = rsFamilia("nombre")
            codFamilia = rsFamilia("codigo")
        End If
        rsFamilia.Close()



    End Function

    Public Sub dObtenercoste(ByVal bd As UtilidadesNet.ConexionNet, ByVal codigo As String, ByRef coste As Double, ByRef precio As Double)
        Dim sSQL As String
        Dim rsCoste As OleDbDataReader
        sSQL = "Select coste, precio from productos where codigo = '" & Replace(codigo, "'", "''") & "'"
        rsCoste = bd.ConsultaBD(sSQL)
        ' coste and precio are written only when a row exists and the field is not null, so
        ' callers should set them beforehand.
        If rsCoste.Read Then
            If IsDBNull(rsCoste("coste")) Then
            Else
                coste = rsCoste("coste")
            End If
            If IsDBNull(rsCoste("precio")) Then
            Else
                precio = rsCoste("precio")
            End If
        End If
        rsCoste.Close()
    End Sub

    Public Function dObtenercosteMenu(ByVal bd As UtilidadesNet.ConexionNet, ByVal codigo As String, ByRef precio As Double) As Double
        Dim sSQL As String
        Dim rsCoste As OleDbDataReader
        ' The code is converted with Val and looked up in seccion, not productos; a null or
        ' missing coste returns 0, and precio is left unchanged in that case.
        sSQL = "Select coste,precio from seccion where codigo =" & Val(codigo)
        dObtenercosteMenu = 0
        rsCoste = bd.ConsultaBD(sSQL)
        If rsCoste.Read Then
            If IsDBNull(rsCoste("coste")) Then
            Else
                dObtenercosteMenu = rsCoste("coste")
            End If
            If IsDBNull(rsCoste("precio")) Then
            Else
                precio = rsCoste("precio")
            End If
        End If
        rsCoste.Close()
    End Function

    Friend Function ObtenerSeccionxCodigo(bd As UtilidadesNet.ConexionNet, codigo As Long) As String
        Dim rsSeccion As OleDbDataReader
        Dim sSQL As String
        Dim nombre As String = ""

        sSQL = "select Nombre from seccion where codigo =" & codigo
        rsSeccion = bd.ConsultaBD(sSQL)
        ' Returns "" when no section has that code.
        If rsSeccion.Read Then nombre = rsSeccion("nombre")
        rsSeccion.Close()

        Return nombre
    End Function

    Public Function obtenerNomPromocion(ByVal bd As UtilidadesNet.ConexionNet, ByVal codPromo As Integer) As String
        'Devuelve el nombre de la promocion a la que pertenece el detalle_Factura
        Dim sSQL As String
        Dim rsNomPromo As OleDbDataReader
        Dim nombrePromocion As String = ""
        sSQL = "Select descripcion from promociones where numero = " & codPromo
        rsNomPromo = bd.ConsultaBD(sSQL)
        If rsNomPromo.Read Then
            nombrePromocion = rsNomPromo("Descripcion")
        End If
        rsNomPromo.Close()
        ' Promotion codes 3 and 4 always get these fixed names, replacing whatever the table held.
        If codPromo = 3 Then
            nombrePromocion = "Descuento x Porcentaje"
        ElseIf codPromo = 4 Then
            nombrePromocion = "Unidades x Importe"
        End If
        obtenerNomPromocion = nombrePromocion
    End Function

    ''' <summary>
    ''' Obtener la población y los teléfonos del cliente a partir de su codigo
    ''' </summary>
    ''' <param name="bd">Conexion a la base de datos</param>
    ''' <param name="cod">Código del cliente</param>
    ''' <param name="tlf1"> paso de referencia del telefono 1 del cliente</param>
    ''' <param name="tlf2"> paso de referencia del telefono2 del cliente</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObtenerNomTlfYPobxCodigo(bd As UtilidadesNet.ConexionNet, ByVal cod As Long, ByRef tlf1 As String, ByRef tlf2 As String) As String
        Dim sSQL As String
        Dim rsCliente As OleDbDataReader
        Dim poblacion As String = ""
        tlf1 = ""
        tlf2 = ""

        ' A code of 0 or below skips the query, returning "" and empty phones. The returned string
        ' is the client's Poblacion, and the landline and mobile numbers come back through tlf1
        ' and tlf2.
        If cod > 0 Then
            sSQL = "Select Telefono, movil, Poblacion from clientes where codigo = " & cod
            rsCliente = bd.ConsultaBD(sSQL)
            If rsCliente.Read Then
                poblacion = IIf(IsDBNull(rsCliente("Poblacion")), "", rsCliente("Poblacion"))
                tlf1 = IIf(IsDBNull(rsCliente("telefono")), "", rsCliente("telefono"))
                tlf2 = IIf(IsDBNull(rsCliente("movil")), "", rsCliente("movil"))
            End If
            rsCliente.Close()
        End If
        ObtenerNomTlfYPobxCodigo = poblacion
    End Function

    Public Function ObtenerNomClienteYCodigoxCodigo(bd As UtilidadesNet.ConexionNet, ByVal cod As Long, ByRef codigo As String) As String
        Dim sSQL As String
        Dim rsCliente As OleDbDataReader
        ' "Cliente Generico" is returned when no client row matches the code; codigo is then
        ' left unchanged.
        Dim nombre As String = "Cliente Generico"
        sSQL = "Select Nombre,Apellidos from clientes where codigo = " & cod
        rsCliente = bd.ConsultaBD(sSQL)
        If rsCliente.Read Then
            nombre = rsCliente("nombre") & " " & rsCliente("apellidos")
            codigo = cod
        End If
        rsCliente.Close()
        ObtenerNomClienteYCodigoxCodigo = nombre
    End Function

    Public Function ObtenerNomClienteYNIFxCodigo(bd As UtilidadesNet.ConexionNet, ByVal cod As Long, ByRef nif As String) As String
        Dim sSQL As String
        Dim rsCliente As OleDbDataReader
        Dim nombre As String = "Cliente Generico"
        nif = ""

        ' For a code of 0 or below, the generic name and an empty NIF are returned without
        ' querying.
        If cod > 0 Then
            sSQL = "Select Nombre,Apellidos, cif from clientes where codigo = " & cod
            rsCliente = bd.ConsultaBD(sSQL)
            If rsCliente.Read Then
                nombre = rsCliente("nombre") & " " & rsCliente("apellidos")
                nif = IIf(IsDBNull(rsCliente("cif")), "", rsCliente("cif"))
            End If
            rsCliente.Close()
        End If
        ObtenerNomClienteYNIFxCodigo = nombre
    End Function

    Public Function obtenerCosteProdxCodigo(bd As UtilidadesNet.ConexionNet, ByVal cod As Long) As Double
        Dim sSQL As String
        Dim rsCoste As OleDbDataReader
        Dim coste As Double = 0
        ' The numeric code is embedded as a quoted literal; returns 0 when no product matches.
        sSQL = "Select coste from productos where codigo = '" & cod & "'"
        rsCoste = bd.ConsultaBD(sSQL)
        If rsCoste.Read Then coste = rsCoste("coste")
        rsCoste.Close()
        obtenerCosteProdxCodigo = coste
    End Function

    Public Sub ObtenerDatosPedido(bd As UtilidadesNet.ConexionNet, estaCobrada As Boolean, numVenta As String, ByRef nomCamarero As String, ByRef hora As Date, ByRef total As Double, ByRef estado As String)
        Dim sSQL As String
        Dim rsEst As OleDbDataReader
        Dim tabla As String
        nomCamarero = ""
        hora = CDate("1/1/2000")
        total = 0
        estado = ""
        ' Paid sales are looked up in cabecera_factura and open ones in cabecera_factura_temp,
        ' with estado preset to match.
        If estaCobrada Then
            tabla = "cabecera_factura"
            estado = "Cobrada"
        Else
            tabla = "cabecera_factura_temp"
            estado = "Abierta"
        End If
        sSQL = "Select camarero,hora,total   from " & tabla & " where numero = " & Val(numVenta)
        rsEst = bd.ConsultaBD(sSQL)
        If rsEst.Read Then
            nomCamarero = rsEst("camarero")
            hora = rsEst("hora")
            total = rsEst("total")
        Else

            ' If the sale is not in the first table, the cancellations table is tried and estado
            ' becomes "Eliminada". If that also fails, the defaults remain and estado keeps
            ' "Cobrada" or "Abierta".
            sSQL = "Select camarero,hora,total   from cabecera_factura_anulaciones where numero = " & Val(numVenta)
            rsEst.Close()
            rsEst = bd.ConsultaBD(sSQL)
            If rsEst.Read Then
                nomCamarero = rsEst("camarero")
                hora = rsEst("hora")
                total = rsEst("total")
                estado = "Eliminada"
            End If
        End If
        rsEst.Close()
    End Sub

    Friend Function ObtenerNombreMesXNumero(mes As Integer) As String
        ' Only the month matters; year and day are fixed, and a month outside 1 to 12 makes the
        ' Date constructor throw. Format "MMMM" gives the full month name in the current culture.
        Return Format(New Date(2000, mes, 1), "MMMM")
    End Function

    Public Function obtenerDescuentoXNumero(bd As UtilidadesNet.ConexionNet, numventa As Long) As Double
        Dim rsDescuento As OleDbDataReader
        Dim sSQL As String
        Dim descuento As Double = 0
        ' Sums the prices of this sale's lines with codigo -99; no rows gives a null sum, which
        ' becomes 0.
        sSQL = "Select sum(Detalle_Factura.Precio) as total  " _
               & " From Detalle_factura  " _
               & "Where detalle_factura.num_factura = " & numventa _
               & "   And Detalle_factura.codigo = -99"
        rsDescuento = bd.ConsultaBD(sSQL)
        If rsDescuento.Read Then descuento = IIf(IsDBNull(rsDescuento("total")), 0, rsDescuento("total"))

        rsDescuento.Close()
        ' Returns the magnitude; lines of -5 and -2.5 sum to -7.5 and return 7.5.
        obtenerDescuentoXNumero = System.Math.Abs(descuento)
    End Function

    Public Function EsCuentaCompartida(bd As UtilidadesNet.ConexionNet, numventa As Long, codEmp As Long, nomEmp As String, ByRef Nombre As String) As Boolean

        Dim rsEsc As OleDbDataReader
        Dim sSQL As String
        Dim txt As String = ""
        Dim resultado As Boolean = False

        sSQL = "Select Detalle_Factura.codCamarero,  Detalle_Factura.nombreCamarero  " _
               & " From Detalle_factura  " _
               & "Where detalle_factura.num_factura = " & numventa
        rsEsc = bd.ConsultaBD(sSQL)
        While rsEsc.Read
            ' Any line served by a different waiter marks the sale as shared. Each other name is
            ' appended once, skipped when txt already contains it as a substring.
            If codEmp <> rsEsc("codcamarero") Then
                resultado = True
                If Not txt.Contains(rsEsc("nombreCamarero")) Then txt &= " / " & rsEsc("nombreCamarero")
            End If
        End While
        rsEsc.Close()
        ' Nombre is set only for shared sales; for example, nomEmp E1 and another waiter E2 give
        ' "Venta Compartida entre E1 / E2".
        If resultado Then Nombre = "Venta Compartida entre " & nomEmp & txt
        Return resultado
    End Function

#End Region



#Region "Funciones Privadas"


#End Region

#Region "Procedimientos Públicos"
#End Region

#Region "Procedimientos Privados"
#End Region

End Module
