Imports System.Data.Objects.DataClasses
Imports bdParlamento
Imports bdParlamento.Utilidades
Imports DevExpress.Xpf.Grid
Imports GestionParlamento.Enumeraciones
Imports System.IO
Imports System.Text
Imports System.Windows.Controls
Imports norbeno.Datos
Imports zendaVex
Imports zendaVex.AyudantesVB
Imports bdParlamento.PERSONAS
Imports System.Windows
Imports System.Data.Objects
Imports DevExpress.Xpf.Editors
Imports DevExpress.Data
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.Data.Entity
Imports bdParlamento.Enumeraciones.Auditoria

Public Class ucGenerarFicheroGestionEconomica : Implements IApLineas

    Private bd As parlamentoEntities
    Private WithEvents apLineas As ApLineas
    Friend idNomina As Integer

    ''' <summary>
    ''' Writes one record for each payroll line with a nonzero amount. Earnings take precedence: a
    ''' line with both earnings and deductions gets only the "D" record. An empty DirectorioDestino
    ''' asks the user for a path. Otherwise the fixed file name is appended straight to the
    ''' directory, so the directory must end with a separator. Errors are shown here and not
    ''' rethrown, so callers never see a failure.
    ''' </summary>
    Friend Shared Sub GenerarFichero(bd As parlamentoEntities, ns As List(Of NOMINATRABAJADORCABECERA), DirectorioDestino As String)

        Try
            If ns.Count = 0 Then Throw New Exception("Marque primero las personas de las que quiere generar el fichero SEPA")

            Dim primera = ns(0)
            Dim rt As String
            Dim Fichero As String
            ' The suggested file name uses the year and month of the first person's payroll only.
            ' First throws if that payroll id is not found.
            Dim n = bd.NOMINAS.Where(Function(x) x.IDNOMINAS = primera.IDNOMINA).First

            Dim bProcede As Boolean
            bProcede = True

            Fichero = ""
            If DirectorioDestino <> "" Then
                Fichero = DirectorioDestino & "FICHERO_GESTION_ECONOMICA.txt"
            Else
                Dim save = New Microsoft.Win32.SaveFileDialog()
                ' The month is padded to two digits, so month 3 gives "...03.txt".
                save.FileName = "geseco" & n.AÑO.ToString & n.MES.ToString.PadLeft(2, "0") & ".txt"
                save.Filter = "Archivo txt|*.txt"
                save.DefaultExt = ".txt"
                If save.ShowDialog() Then
                    Fichero = save.FileName
                Else
                    bProcede = False
                End If
            End If

            If bProcede Then
                ' ISO-8859-1 writes each accented character as one byte. False overwrites an
                ' existing file. 120 is the buffer size, not the record width.
                Dim sw As New StreamWriter(Fichero, False, Encoding.GetEncoding("iso-8859-1"), 120)
                ' Records are grouped by person in NIF order, and each person's lines follow in
                ' budget application order.
                For Each rn In ns.OrderBy(Function(x) x.PERSONAS.NIF)
                    Dim Lineas As List(Of NOMINATRABAJADORLINEA) = rn.NOMINATRABAJADORLINEA.OrderBy(Function(x) x.APLICACIONPRESUPUESTARIA).ToList
                    Dim bLiq = rn.ESLIQUIDACIONDIPUTADO
                    Dim der As String

                    Select Case rn.TIPOPERSONA.CODIGO
                        Case "TIPPER.ALTOCARGO" : der = "4"
                        Case "TIPPER.DIPASIG" : der = "6"
                        Case Else : der = "1"
                    End Select

                    ' A settlement overrides the code taken from the person type.
                    If bLiq Then der = "2"

                    For Each i In Lineas
                        rt = "".PadLeft(120, " ")
                        '1 al 12
                        rt = "HAB1".PadRight(12, " ")
                        '13
                        If i.TOTALRETRIBUCIONES <> 0 Then
                            'INDICADOR ALTA BP
                            rt = rt & "D"
                            '14 al 31 a blanco
                            rt = rt & "".PadLeft(18, " ")
                            '32 al 35
                            rt = rt & rn.NOMINAS.AÑO.ToString
                            '36 al 37 MES
                            '38 al 42 APININT
                            If bLiq Then
                                ' Settlements keep the whole budget application without dots. The
                                ' other branches take 6 characters from position 6, so their
                                ' application must be at least 12 characters long or Substring
                                ' throws.
                                rt = rt & "0201" & " 11B  " & i.APLICACIONPRESUPUESTARIA.Replace(".", "").PadRight(7, " ")
                            Else
                                If rn.TIPOPERSONA.CODIGO = "TIPPER.OF" Then
                                    ' Only person type "TIPPER.OF" uses "0204"; every other
                                    ' non-settlement uses "0201".
                                    rt = rt & "0204" & " 11B  " & i.APLICACIONPRESUPUESTARIA.Substring(6, 6).Replace(".", "").PadRight(7, " ")
                                Else
                                    rt = rt & "0201" & " 11B  " & i.APLICACIONPRESUPUESTARIA.Substring(6, 6).Replace(".", "").PadRight(7, " ")

                                End If
                            End If
                            '43 Importe +/-
                            '44 -52 Importe
                            If i.TOTALRETRIBUCIONES > 0 Then
                                ' The amount is written in cents, with Int dropping fractions of a
                                ' cent. For example, 1234.567 becomes 123456, written as
                                ' "00123456". The field is not cut, so amounts over 8 digits push
                                ' every later field to the right.
                                rt = rt & Int(i.TOTALRETRIBUCIONES * 100).ToString.PadLeft(8, "0")
                            Else
                                ' A negative amount keeps the 8-character width: a sign plus 7
                                ' digits. For example, -12.5 becomes "-0001250".
                                rt = rt & "-" & Int(i.TOTALRETRIBUCIONES * -100).ToString.PadLeft(7, "0")
                            End If

                            '53 Derechos, deberes administrativo
                            rt = rt & der

                            '54 a 58 Codigo Aplicacion DIP
                            rt = rt & "".PadLeft(5, " ")
                            '59 a 70 Nif cobrador
                            rt = rt & "".PadLeft(12, "0")
                            '71 a 73 Tipo Identificacion Nif/Pasaporte
                            rt = rt & "".PadLeft(3, "0")
                            '74 a 75 estadisticas liq.diputados
                            rt = rt & " "
                            '76 a 87 Importe Retención
                            rt = rt & "".PadLeft(12, "0")
                            '88 a 93 Codigo Percepcion IRPF
                            rt = rt & "".PadLeft(6, "0")
                            '94 a 101 percepciones neto
                            rt = rt & "".PadLeft(8, " ")
                            '102 a 106 Resultado provisional
                            rt = rt & "".PadLeft(5, " ")
                            '107 a 113 importe resultado provisionam
                            rt = rt & "".PadLeft(7, " ")
                            sw.WriteLine(rt)

                        ElseIf i.TOTALDEDUCCIONES <> 0 Then
                            '13
                            rt = rt & "R"
                            ' 14 a 31 Blancos
                            rt = rt & "".PadLeft(18, " ")
                            '32 al 34
                            '35 'Clase
                            '36 al 51 concepto
                            If bLiq Then
                                rt = rt & "3" & "     " & i.APLICACIONPRESUPUESTARIA.Replace(".", "").PadRight(15, " ")
                            Else
                                'SE CONSERVAN TODOS LOS DIGITOS DE LA APLICACION PRESUPUESTARIA
                                rt = rt & "3" & "     " & i.APLICACIONPRESUPUESTARIA.Replace(".", "").PadRight(15, " ")
                            End If
                            '53 a 60 importe +/-
                            '61 a 68 IMPORTE
                            If i.TOTALDEDUCCIONES > 0 Then
                                rt = rt & Int(i.TOTALDEDUCCIONES * 100).ToString.PadLeft(8, "0")
                            Else
                                rt = rt & "-" & Int(i.TOTALDEDUCCIONES * -100).ToString.PadLeft(7, "0")
                            End If
                            '69 a 69
                            rt = rt & der
                            '70 a 75
                            rt = rt & "".PadLeft(5, " ")
                            '76 a 87 Nif pagador
                            rt = rt & "".PadLeft(12, "0")
                            '88 a 90 Tipo Identificacion Nif/Pasaporte
                            rt = rt & "".PadLeft(3, "0")
                            '91 a 92 consignaciones
                            rt = rt & " "
                            ' Only general concept 4 fills the retention field with IMPORTE in
                            ' cents (12 digits, or a sign plus 11). Every other concept gets
                            ' zeros.
                            If i.IDCONCEPTOGENERAL <> 4 Then
                                rt = rt & "".PadLeft(12, "0")
                            Else
                                '93 a 104 importe retencion
                                If i.IMPORTE > 0 Then
                                    rt = rt & Int(i.IMPORTE * 100).ToString.PadLeft(12, "0")
                                Else
                                    rt = rt & "-" & Int(i.IMPORTE * -100).ToString.PadLeft(11, "0")
                                End If
                            End If

                            '105 a 110 Codigo  percepcion IRPF
                            rt = rt & "".PadLeft(6, "0")
                            '111 -118 Impregtes NETOS
                            rt = rt & "".PadLeft(8, " ")
                            '119 a 123 Resultado Provisional
                            rt = rt & "".PadLeft(5, " ")
                            '124 a 130 Importe resultado provisional
                            rt = rt & "".PadLeft(7, " ")
                            sw.WriteLine(rt)

                        End If
                    Next
                    '-------INTEGRAMOS LINEA DE HABERES------------------
                    If rn.TOTALDEVENGADO - rn.TOTALHABERES > 1 Then
                        rt = "".PadLeft(120, " ")
                        '1 al 12
                        rt = "HBA1".PadRight(12, " ")
                        '13
                        rt = rt & "R"
                        '14 a 31 Blancos
                        rt = rt & "".PadLeft(18, " ")
                        '32 al 34
                        '35 'Clase
                        '36 al 51 concepto
                        rt = rt & "3" & "     " & "20009".PadRight(15, " ")
                        '53 a 60 importe +/-
                        '61 a 68 IMPORTE
                        rt = rt & "0".PadLeft(8, "0")
                        '69 a 69
                        rt = rt & der
                        '70 a 75
                        rt = rt & "".PadLeft(5, " ")
                        '76 a 87 Nif pagador
                        rt = rt & "".PadLeft(12, "0")
                        '88 a 90 Tipo Identificacion Nif/Pasaporte
                        rt = rt & "".PadLeft(3, "0")
                        '91 a 92 consignaciones
                        rt = rt & " "
                        '93 a 104 importe retencion
                        rt = rt & Math.Max(0, Int((rn.TOTALDEVENGADO - rn.TOTALHABERES) * 100)).ToString.PadLeft(12, "0")
                        '105 a 110 Codigo  percepcion IRPF
                        rt = rt & "".PadLeft(6, "0")
                        '111 -118 Importes NETOS
                        rt = rt & "".PadLeft(8, " ")
                        '119 a 123 Resultado Provisional
                        rt = rt & "".PadLeft(5, " ")
                        '124 a 130 Importe resultado provisional
                        rt = rt & "".PadLeft(7, " ")
                        sw.WriteLine(rt)

                    End If
                    '----------------------------------------------------


                Next
                ' Close flushes the buffered records. An exception before this point leaves the
                ' writer open and the file incomplete.
                sw.Close()

                ' The count message appears only in the interactive path. Errors are still shown
                ' in both paths.
                If DirectorioDestino = "" Then DXMessageBox.Show("GENERADOS REGISTROS DE INTERCAMBIO DE " & ns.Count.ToString() & " PERSONAS", "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

        Catch ex As Exception
            ' Any splash screen still active is closed before the error message appears.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Public Sub CalculaTotales()
    End Sub

    Private Sub cbTipoPersona_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles cbTipoPersona.EditValueChanged
        Try
            ' A null value comes from clearing the combo and does not reload the grid.
            If cbTipoPersona.EditValue IsNot Nothing Then ObtenerNominas()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    Public Function ObtenerNominas() As List(Of NOMINATRABAJADORCABECERA)
        Try
            If cbTipoPersona.EditValue Is Nothing Then Throw New Exception("Primero debe seleccionar un tipo de Persona")

            ' EditValue must hold a boxed Integer; DirectCast throws for any other type.
            Dim idTipoPersona As Integer = DirectCast(cbTipoPersona.EditValue, Integer)

            Dim result = FuncionesNominas.ObtieneNominaTrabajadorCabecera(bd, idNomina, CType(idTipoPersona, EnumPersonasExportacion), False)

            gcNominas.ItemsSource = result

            Return result

        Catch ex As Exception
            ' Rethrows with the stack trace intact. The callers' handlers show the message.
            Throw
        End Try
    End Function

    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        ' First throws if idNomina does not match any payroll, so idNomina must be set before the
        ' lines are loaded.
        lgFiltro.Header = "Generación Fichero para Gestión Económica Nómina: " & bd.NOMINAS.First(Function(x) x.IDNOMINAS = idNomina).DESCRIPCION

        apLineas.ContenedorL.btSeleccionar.IsVisible = True
        apLineas.ContenedorL.btInvertir.IsVisible = True
    End Sub

    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Select Case idAccion
            Case 1 'Crear fichero

                Dim ns = ObtieneListaNominasSeleccionadas()
                ' An empty DirectorioDestino makes GenerarFichero show the save dialog.
                GenerarFichero(bd, ns, "")

            Case Else
        End Select
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim ac As New List(Of Accion)
            ac.Add(New Accion With {.idAccion = 1, .Descripcion = "CREAR FICHERO"})
            apLineas.ContenedorL.cbAcciones.ItemsSource = ac
            apLineas.ContenedorL.beAcciones.EditValue = ac.First.idAccion
            cbTipoPersona.ItemsSource = Enumeraciones.Utilidades.ListadoTipoPersonasExportar()

            ' With no group chosen, ObtenerNominas throws, and the catch below shows its message.
            If cbTipoPersona.EditValue Is Nothing Then
                gcNominas.ItemsSource = ObtenerNominas()
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements ILineas.NombreTablaBase
        Get
            Return "NOMINATRABAJADORCABECERA"
        End Get
    End Property

    Public Sub Nuevo() Implements ILineas.Nuevo
    End Sub

    Public Function ObtieneCampoIndice() As String Implements ILineas.ObtieneCampoIndice
        Return "IDNOMINATRABAJADOR"
    End Function

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements ILineas.ObtieneContexto
        bd = NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements ILineas.ObtienePermisos
        ' This screen only exports, so delete and new are always denied, whatever the shared
        ' profile grants.
        Dim pp = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        pp.Eliminar = False
        pp.Nuevos = False
        Return pp
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements ILineas.ObtieneRejilla
        Return gcNominas
    End Function

    Public ReadOnly Property Titulo As String Implements ILineas.Titulo
        Get
            Return "Generación fichero gestión económica"
        End Get
    End Property

    Private Function ObtieneListaNominasSeleccionadas() As List(Of NOMINATRABAJADORCABECERA)
        Dim res As List(Of NOMINATRABAJADORCABECERA)

        ' In selection mode, only rows marked in the Seleccionar column count, taken from the full
        ' query rather than the visible rows.
        If apLineas.ContenedorL.btSeleccionar.IsChecked Then

            ' The grid's DataContext must be an ObjectQuery of headers; this cast throws
            ' otherwise. ToList runs the query again against the database.
            Dim nn = CType(gcNominas.DataContext, ObjectQuery(Of NOMINATRABAJADORCABECERA)).ToList

            res = (From n In nn
                   Where apLineas.ElementosSeleccionados.GetIsSelected(n.IDNOMINATRABAJADOR)
                   Select n).ToList

            ' An empty selection stops here, before GenerarFichero's own empty check is reached.
            If res.Count = 0 Then Throw New Exception("Marque primero las nominas a las que quiere realizar la acción (Columna Seleccionar)")

        Else
            '--cogiendo las marcadas en la rejilla
            res = New List(Of NOMINATRABAJADORCABECERA)
            ' Outside selection mode, every visible row is used, so the grid's filters decide who
            ' is exported.
            For i As Integer = 0 To gcNominas.VisibleRowCount - 1

                Dim varianceHandle As Integer = gcNominas.GetRowHandleByVisibleIndex(i)
                ' Group rows hold no header and are skipped. Rows inside collapsed groups are not
                ' visible, so they are left out too.
                If (Not gcNominas.IsGroupRowHandle(varianceHandle)) Then
                    Dim o As NOMINATRABAJADORCABECERA = gcNominas.GetRow(varianceHandle)
                    res.Add(o)
                End If
            Next
            If res.Count = 0 Then Throw New Exception("No hay nadie a quien realizar la acción. Si el listado está agrupado, debe expandir los grupos que desee")

        End If
        Return res
    End Function

End Class
