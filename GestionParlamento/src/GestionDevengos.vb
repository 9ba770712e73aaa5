Imports bdParlamento
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Accruals (DEVENGOS) and their payees (PERCEPTORES): the actions of ucDevengos and ucPerceptores, moved here
''' unchanged from their EjecutarAccion so that they run without WPF (the screens call them from the same place).
''' </summary>
Public Module GestionDevengos

    ''' <summary>
    ''' The payee with this NIF, or a new one counted in Nuevos. The source rows only give NIF and name, so the other
    ''' required fields take fixed values (province 41, no representative, no Ceuta/Melilla income).
    ''' </summary>
    Public Function ObtienePerceptor(bd As parlamentoEntities, Nif As String, Nombre As String, ByRef Nuevos As Integer) As PERCEPTORES
        If bd.PERCEPTORES.Any(Function(x) x.NIFPERCEPTOR = Nif) Then Return bd.PERCEPTORES.First(Function(x) x.NIFPERCEPTOR = Nif)
        Nuevos += 1
        Dim Perceptor As New PERCEPTORES With {.NIFPERCEPTOR = Nif, .APELLIDOSNOMBREDENOMINACION = Nombre, .CODIGOPROVINCIA = "41",
                                               .NIFREPRESENTANTE = "", .RENTASOBTENIDASENCEUTAOMELILLA = False}
        bd.PERCEPTORES.AddObject(Perceptor)
        ' Saved at once because the query above reads the database, where unsaved added payees do not show up;
        ' without this, a later row with the same NIF would create a second payee.
        bd.SaveChanges()
        Return Perceptor
    End Function

    ''' <summary>
    ''' Looks up the key (CLAVDEV) and subkey (SUBCLAVDEV; none when empty) of every row of the view before an import
    ''' adds any payee: ObtienePerceptor saves a new payee at once, so an unknown code met later in the loop would leave
    ''' the payees of the rows before it stored. First throws on an unknown code, as the loop's own lookups do.
    ''' </summary>
    Private Sub BuscaClaves(bd As parlamentoEntities, filas As DataRowCollection)
        For Each codigo In (From f As DataRow In filas From c In {"CLAVDEV." & CStr(f("CLAVE")), "SUBCLAVDEV." & CStr(f("SUBCLAVE"))} Where c <> "SUBCLAVDEV." Select c).Distinct.ToList
            bd.ENUMERACIONES.First(Function(x) x.CODIGO = codigo)
        Next
    End Sub

    ''' <summary>ucDevengos action 1: imports the Sicalwin view (CONF.SICALWIN-NV over CONF.SICALWIN-CS); imported accruals are marked reviewed today.</summary>
    Public Sub ImportaSicalwinDevengos(bd As parlamentoEntities, ByRef vNumPerceptoresInc As Integer, ByRef vNumDevengosInc As Integer)
        ' First throws when the code is missing. The caller's catch shows the error.
        Dim vConfCS = (From x In bd.ENUMERACIONES Where x.CODIGO = "CONF.SICALWIN-CS").First.VALORALFABETICOLARGO
        Dim vConfNV = (From x In bd.ENUMERACIONES Where x.CODIGO = "CONF.SICALWIN-NV").First.VALORALFABETICO1
        Dim con = New OracleConnection(vConfCS)
        Dim ds As New DataSet()
        Using con
        con.Open()
        Dim da As New OracleDataAdapter("Select * FROM " & vConfNV, con)

        da.Fill(ds, "Datos190")
        End Using
        BuscaClaves(bd, ds.Tables(0).Rows)

        For Each dr In ds.Tables(0).Rows
            ' CStr, CInt, CDbl and CDate throw on a null column. That stops the import
            ' at that row. Recipients added before it stay saved, but none of the new
            ' payments are.
            Dim vNIF = CStr(dr("DNI"))
            Dim vNombre = CStr(dr("NOMBRE"))
            Dim vClave = CStr(dr("CLAVE"))
            Dim vSubclave = CStr(dr("SUBCLAVE"))
            Dim vConcepto = CStr(dr("CONCEPTO"))
            Dim vEjercicio = CInt(dr("EJERCICIO"))
            Dim vMes = CInt(dr("MES"))
            Dim vFecha = CDate(dr("FECHA"))
            Dim vEjercicioDeveng = CInt(dr("EJERCICIO_DEVENGO"))
            Dim vBase = CDbl(dr("BASE"))
            Dim vCuota = CDbl(dr("CUOTA"))
            Dim vGastos = CDbl(dr("GASTOS"))
            Dim vTipoRetencion = CDbl(dr("TIPO_RETENCION"))

            Dim vPerceptor As PERCEPTORES = ObtienePerceptor(bd, vNIF, vNombre, vNumPerceptoresInc)
            ' A row counts as already imported only when this recipient has a payment
            ' with the same base, key, subkey (no subkey matching no subkey), withheld amount and date. Any
            ' difference adds a new payment.
            If Not vPerceptor.DEVENGOS.Any(Function(x) x.PERCEPCIONESINTEGRAS = vBase AndAlso
                                               x.IDCLAVE.HasValue AndAlso x.CLAVE.CODIGO = "CLAVDEV." & vClave AndAlso
                                               If(vSubclave = "", Not x.IDSUBCLAVE.HasValue, x.IDSUBCLAVE.HasValue AndAlso x.SUBCLAVE.CODIGO = "SUBCLAVDEV." & vSubclave) AndAlso
                                               x.RETENCIONES = vCuota AndAlso
                                               x.FECHA = vFecha) Then
                Dim vDevengo = New DEVENGOS
                vDevengo.FECHA = vFecha
                ' The key has a matching enumeration: BuscaClaves looked it up before the loop.
                vDevengo.IDCLAVE = (From c In bd.ENUMERACIONES Where c.CODIGO = "CLAVDEV." & vClave).First.IDENUMERACION
                ' An empty subkey leaves IDSUBCLAVE unset.
                If vSubclave <> "" Then
                    vDevengo.IDSUBCLAVE = (From c In bd.ENUMERACIONES Where c.CODIGO = "SUBCLAVDEV." & vSubclave).First.IDENUMERACION
                End If
                vDevengo.PERCEPCIONESINTEGRAS = vBase
                vDevengo.RETENCIONES = vCuota
                vDevengo.EJERCICIO = vEjercicioDeveng
                vDevengo.MES = vMes
                vDevengo.CONCEPTO = vConcepto
                vDevengo.ORIGENDATO = "SICALWIN"
                ' Imported payments are marked as reviewed today.
                vDevengo.FECHAFISCALIZACION = Now.Date
                vPerceptor.DEVENGOS.Add(vDevengo)
            ' Attaches the new accrual now (EF4's EntityCollection did so on Add), so that CLAVE and SUBCLAVE follow its
            ' keys and a later row of this import with the same amounts finds it in the check above.
            bd.DetectChanges()
                vNumDevengosInc += 1
            End If
        Next
        ' One save for all new payments, so an error here loses every payment from
        ' this run.
        bd.SaveChanges()
    End Sub

    ''' <summary>ucPerceptores action 1: the same import, without the review date.</summary>
    Public Sub ImportaSicalwinPerceptores(bd As bdParlamento.parlamentoEntities, ByRef contPerceptor As Integer, ByRef contDevengo As Integer)
        Dim OraConsexion, tabla As String
        'TRAEMOS DATOS CALVAR (Cadena de conexio/Tabla)
        OraConsexion = (From x In bd.ENUMERACIONES Where x.CODIGO = "CONF.SICALWIN-CS").First.VALORALFABETICOLARGO
        tabla = (From x In bd.ENUMERACIONES Where x.CODIGO = "CONF.SICALWIN-NV").First.VALORALFABETICO1
        'conexion
        Dim cn As OracleConnection = New OracleConnection(OraConsexion)
        Dim dsCore As DataSet = New DataSet
        Using cn
        cn.Open()

        Dim adpCargo As OracleDataAdapter
        ' The table name comes from the setting as stored.
        adpCargo = New OracleDataAdapter("Select * FROM " & tabla, cn)
        adpCargo.Fill(dsCore, "Datos190")
        End Using
        BuscaClaves(bd, dsCore.Tables(0).Rows)
        For Each fila In dsCore.Tables(0).Rows
            ' Direct casts from the row, so a DBNull in any of these columns throws
            ' and ends the whole import.
            Dim nif As String = fila("DNI")
            Dim nombre As String = fila("NOMBRE")
            Dim clave As String = fila("CLAVE")
            Dim subclave As String = fila("SUBCLAVE")
            Dim concepto As String = fila("CONCEPTO")
            Dim ejercicio As Integer = fila("EJERCICIO")
            Dim mes As Integer = fila("MES")
            Dim fecha As Date = fila("FECHA")
            Dim ejercicioDevengo As Integer = fila("EJERCICIO_DEVENGO")
            Dim base As Double = fila("BASE")
            Dim cuota As Double = fila("CUOTA")
            Dim gastos As Double = fila("GASTOS")
            Dim tipoRetencion As Double = fila("TIPO_RETENCION")
            'COMPROBAR SI PERCEPTOR EXISTE EN EL CAMBIO, SI EXISTE COMPROBAR SI EXISTE DEVENGO SINO AÑADIR, SINO CREAR PERCEPTOR Y DEVENGO
            Dim Perceptor As bdParlamento.PERCEPTORES = ObtienePerceptor(bd, nif, nombre, contPerceptor)

            ' A payment counts as already recorded only when base, retention, date,
            ' key code and subkey code (or no subkey on both) all match an existing one.
            If Not Perceptor.DEVENGOS.Any(Function(x) x.PERCEPCIONESINTEGRAS = base AndAlso x.CLAVE.CODIGO = "CLAVDEV." & clave AndAlso If(subclave = "", x.IDSUBCLAVE Is Nothing, x.IDSUBCLAVE IsNot Nothing AndAlso x.SUBCLAVE.CODIGO = "SUBCLAVDEV." & subclave) AndAlso x.RETENCIONES = cuota AndAlso x.FECHA = fecha) Then
                Dim dev As New bdParlamento.DEVENGOS
                dev.FECHA = fecha
                ' The key code has an enumeration: BuscaClaves looked it up before the loop.
                dev.IDCLAVE = (From x In bd.ENUMERACIONES Where x.CODIGO = "CLAVDEV." & clave).First.IDENUMERACION
                ' An empty subkey leaves IDSUBCLAVE unset.
                If subclave <> "" Then
                    dev.IDSUBCLAVE = (From x In bd.ENUMERACIONES Where x.CODIGO = "SUBCLAVDEV." & subclave).First.IDENUMERACION
                End If
                dev.PERCEPCIONESINTEGRAS = base
                dev.RETENCIONES = cuota
                dev.EJERCICIO = ejercicioDevengo
                dev.MES = mes
                dev.CONCEPTO = concepto
                dev.ORIGENDATO = "SICALWIN"
                Perceptor.DEVENGOS.Add(dev)
                ' Attaches the new accrual now (EF4's EntityCollection did so on Add), so that CLAVE and SUBCLAVE follow its
                ' keys and a later row of this import with the same amounts finds it in the check above.
                bd.DetectChanges()
                contDevengo += 1
            End If

        Next
        bd.SaveChanges()
    End Sub

    ''' <summary>ucDevengos actions 2 (mark as reviewed today) and 3 (clear the review date) on the accruals L.</summary>
    Public Sub MarcaFiscalizacion(bd As parlamentoEntities, L As List(Of DEVENGOS), idAccion As Integer)
        '' Se ponen como fechas de fiscalización la fecha de ahora o como vacías, dependiendo
        '' del botón pulsado
        For Each d In L
            If idAccion = 2 Then
                d.FECHAFISCALIZACION = Now.Date
            Else
                d.FECHAFISCALIZACION = Nothing
            End If
        Next
        ' One save covers every changed row.
        bd.SaveChanges()
    End Sub

End Module
