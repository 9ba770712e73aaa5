' Builds one person's per-day attendance rows for an XHTML report from the parlamentoEntities
' database. LeeAsistencias walks the ASISTENCIAS records for a date and stores the scheduled,
' worked and difference times in shared TimeSpan fields. For each record it emits a CABEFECH block
' followed by a DATOSHOR block. Cabefech and Datoshor take no times as arguments and read only
' those shared fields, so LeeAsistencias must set the fields before each call. The other Cabe*
' routines also turn values into "$nnn" ParametroXHTML lists and pass them to AñadeBloque with a
' template block name.
Imports norbeno

Partial Public Class GeneraXHTMLPicadasEF

    ''' <summary>
    ''' Returns True for a Saturday or a Sunday, or when any FIESTAS row has a FECHA equal to Fecha.
    ''' VB's Or does not short-circuit, so the FIESTAS query also runs on weekends.
    ''' </summary>
    Private Function EsFiestaSabadoDomingo(bd As bdParlamento.parlamentoEntities, Fecha As Date) As Boolean
        Try
            Return (Fecha.DayOfWeek = System.DayOfWeek.Sunday Or Fecha.DayOfWeek = System.DayOfWeek.Saturday) Or
               bd.FIESTAS.Where(Function(x) x.FECHA = Fecha).Count > 0
        Catch ex As Exception

            Throw ex
        End Try
    End Function
    Private Sub Cabedepa(BloquesPlantilla As List(Of BloquesXHTML), Departamento As String)
        Try
            Dim ListaParametros As List(Of ParametroXHTML) = New List(Of ParametroXHTML)
            ListaParametros = New List(Of ParametroXHTML)
            Dim miparametro As New ParametroXHTML
            miparametro.Codigo = "$001"
            ' Replaces the accented vowels and ñ, in lower and upper case, with named HTML
            ' entities so the text can be placed in XHTML. Every other character passes through
            ' unchanged.
            miparametro.Valor = Departamento.Replace("á", "&aacute;").Replace("Á", "&Aacute;").Replace("é", "&eacute;").Replace("É", "&Eacute;").Replace("í", "&iacute;").Replace("Í", "&Iacute;").Replace("ó", "&oacute;").Replace("Ó", "&Oacute;").Replace("ú", "&uacute;").Replace("Ú", "&Uacute;").Replace("ñ", "&ntilde;").Replace("Ñ", "&Ntilde;")
            ListaParametros.Add(miparametro)

            ' The final argument to AñadeBloque differs per block: 0 here, 2 for CABENOMB, 1 for
            ' CABEFECH and 17 for DATOSHOR.
            AñadeBloque(BloquesPlantilla, "CABEDEPA", ListaParametros, 0)
        Catch ex As Exception
            ' Errors are shown in a message box and then swallowed, so the report carries on
            ' without this block.
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Cabenomb(BloquesPlantilla As List(Of BloquesXHTML), Persona As bdParlamento.PERSONAS)
        Try
            Dim ListaParametros As List(Of ParametroXHTML) = New List(Of ParametroXHTML)
            ListaParametros = New List(Of ParametroXHTML)
            Dim miparametro As New ParametroXHTML
            miparametro.Codigo = "$001"
            miparametro.Valor = Persona.APELLIDOSNOMBRE.Replace("á", "&aacute;").Replace("Á", "&Aacute;").Replace("é", "&eacute;").Replace("É", "&Eacute;").Replace("í", "&iacute;").Replace("Í", "&Iacute;").Replace("ó", "&oacute;").Replace("Ó", "&Oacute;").Replace("ú", "&uacute;").Replace("Ú", "&Uacute;").Replace("ñ", "&ntilde;").Replace("Ñ", "&Ntilde;")
            ListaParametros.Add(miparametro)
            miparametro = New ParametroXHTML
            ' The NIF is sent twice, under $002 and under $020. $020 also carries the NIF in
            ' CABEFECH and DATOSHOR.
            miparametro.Codigo = "$002"
            miparametro.Valor = Persona.NIF
            ListaParametros.Add(miparametro)
            miparametro = New ParametroXHTML
            miparametro.Codigo = "$020"
            miparametro.Valor = Persona.NIF
            ListaParametros.Add(miparametro)
            AñadeBloque(BloquesPlantilla, "CABENOMB", ListaParametros, 2)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Cabefech(BloquesPlantilla As List(Of BloquesXHTML), fecha As Date, Nif As String)
        Try
            Dim ListaParametros As List(Of ParametroXHTML) = New List(Of ParametroXHTML)

            Dim miparametro As New ParametroXHTML
            miparametro.Codigo = "$001"
            ' Pads the day and month to two digits, so day 5 and month 3 become "05/03/", followed
            ' by the year, a space and the shared Maota text. LeeAsistencias resets Maota to empty
            ' at the start of a day that has punches.
            miparametro.Valor = fecha.Day.ToString.PadLeft(2, "0") & "/" & fecha.Month.ToString.PadLeft(2, "0") & "/" & fecha.Year.ToString & " " & Maota

            ListaParametros.Add(miparametro)
            miparametro = New ParametroXHTML
            miparametro.Codigo = "$020"
            miparametro.Valor = Nif

            ListaParametros.Add(miparametro)

            AñadeBloque(BloquesPlantilla, "CABEFECH", ListaParametros, 1)

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub
    Private Sub Datoshor(BloquesPlantilla As List(Of BloquesXHTML), Nif As String, Fecha As Date)
        Try
            Dim miparametro As ParametroXHTML
            Dim parametro As String = ""
            Dim ListaParametros As List(Of ParametroXHTML) = New List(Of ParametroXHTML)

            ListaParametros = New List(Of ParametroXHTML)

            miparametro = New ParametroXHTML
            miparametro.Codigo = "$020"
            miparametro.Valor = Nif
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            miparametro.Codigo = "$001"
            miparametro.Valor = Fecha.Day.ToString.PadLeft(2, "0") & "/" & Fecha.Month.ToString.PadLeft(2, "0") & "/" & Fecha.Year.ToString
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            ' Each time cell is formatted as hh:mm and ignores seconds. The zero check comes last,
            ' so a zero duration always gives an empty cell whatever the earlier lines produced.
            parametro = HOR.Hours.ToString.PadLeft(2, "0") & ":" & HOR.Minutes.ToString.PadLeft(2, "0")
            If HOR < HoraCero Then parametro = "-" & HOR.Hours.ToString.PadLeft(2, "0") & ":" & HOR.Minutes.ToString.PadLeft(2, "0")
            If HOR = HoraCero Then parametro = ""
            miparametro.Codigo = "$002"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            parametro = Hora.Hours.ToString.PadLeft(2, "0") & ":" & Hora.Minutes.ToString.PadLeft(2, "0")
            If Hora < HoraCero Then parametro = "-" & Hora.Hours.ToString.PadLeft(2, "0") & ":" & Hora.Minutes.ToString.PadLeft(2, "0")
            If Hora = HoraCero Then parametro = ""
            miparametro.Codigo = "$003"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            miparametro.Codigo = "$004"
            miparametro.Valor = Inci
            If Not (Inci Is Nothing) Then miparametro.Valor = Inci.Replace("á", "&aacute;").Replace("Á", "&Aacute;").Replace("é", "&eacute;").Replace("É", "&Eacute;").Replace("í", "&iacute;").Replace("Í", "&Iacute;").Replace("ó", "&oacute;").Replace("Ó", "&Oacute;").Replace("ú", "&uacute;").Replace("Ú", "&Uacute;").Replace("ñ", "&ntilde;").Replace("Ñ", "&Ntilde;")

            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            parametro = Horatra.Hours.ToString.PadLeft(2, "0") & ":" & Horatra.Minutes.ToString.PadLeft(2, "0")
            If Horatra < HoraCero Then parametro = "-" & Horatra.Hours.ToString.PadLeft(2, "0") & ":" & Horatra.Minutes.ToString.PadLeft(2, "0")
            If Horatra = HoraCero Then parametro = ""
            miparametro.Codigo = "$005"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            parametro = Htra.Hours.ToString.PadLeft(2, "0") & ":" & Htra.Minutes.ToString.PadLeft(2, "0")
            ' Math.Abs is needed because a negative TimeSpan has negative Hours and Minutes. With
            ' it, minus 1:30 is written as "-01:30".
            If Htra < HoraCero Then parametro = "-" & Math.Abs(Htra.Hours).ToString.PadLeft(2, "0") & ":" & Math.Abs(Htra.Minutes).ToString.PadLeft(2, "0")
            If Htra = HoraCero Then parametro = ""
            miparametro.Codigo = "$006"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            parametro = Horabon.Hours.ToString.PadLeft(2, "0") & ":" & Horabon.Minutes.ToString.PadLeft(2, "0")
            ' Horabon and Horabongua have no negative branch and are printed as they are.
            If Horabon = HoraCero Then parametro = ""
            miparametro.Codigo = "$007"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            parametro = Horabongua.Hours.ToString.PadLeft(2, "0") & ":" & Horabongua.Minutes.ToString.PadLeft(2, "0")
            If Horabongua = HoraCero Then parametro = ""
            miparametro.Codigo = "$008"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            parametro = Horainasis.Hours.ToString.PadLeft(2, "0") & ":" & Horainasis.Minutes.ToString.PadLeft(2, "0")
            If Horainasis < HoraCero Then parametro = "-" & Math.Abs(Horainasis.Hours).ToString.PadLeft(2, "0") & ":" & Math.Abs(Horainasis.Minutes).ToString.PadLeft(2, "0")
            If Horainasis = HoraCero Then parametro = ""
            miparametro.Codigo = "$014"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            miparametro.Codigo = "$101"
            miparametro.Valor = ""
            ' $101 and $102 are set to "verde" only when Horabon or Horabongua is positive;
            ' otherwise they stay empty.
            If Horabon > HoraCero Then miparametro.Valor = "verde"
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            miparametro.Codigo = "$102"
            miparametro.Valor = ""
            If Horabongua > HoraCero Then miparametro.Valor = "verde"
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            parametro = Dif.Hours.ToString.PadLeft(2, "0") & ":" & Dif.Minutes.ToString.PadLeft(2, "0")
            If (Dif < HoraCero) Then
                ' Negating the ticks gives the absolute value, so a Dif of minus 0:45 is written
                ' as "-00:45".
                Dim DifAbsoluta = New TimeSpan(Dif.Ticks * -1)
                parametro = "-" & DifAbsoluta.Hours.ToString.PadLeft(2, "0") & ":" & DifAbsoluta.Minutes.ToString.PadLeft(2, "0")
            End If
            If Dif = HoraCero Then parametro = ""
            miparametro.Codigo = "$009"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            ' The "-" is added whatever the sign of Horainc. The cell is blank only when Horainc
            ' is zero, which LeeAsistencias forces before its final call.
            parametro = "-" & Math.Abs(Horainc.Hours).ToString.PadLeft(2, "0") & ":" & Math.Abs(Horainc.Minutes).ToString.PadLeft(2, "0")
            If Horainc = HoraCero Then parametro = ""
            miparametro.Codigo = "$010"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            parametro = Htratar.Hours.ToString.PadLeft(2, "0") & ":" & Htratar.Minutes.ToString.PadLeft(2, "0")
            If Htratar = HoraCero Then parametro = ""
            miparametro.Codigo = "$011"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            ' $012 is always sent empty.
            miparametro.Codigo = "$012"
            miparametro.Valor = ""
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            parametro = Horascurso.Hours.ToString.PadLeft(2, "0") & ":" & Horascurso.Minutes.ToString.PadLeft(2, "0")
            If Horascurso = HoraCero Then parametro = ""
            miparametro.Codigo = "$013"
            miparametro.Valor = parametro
            ListaParametros.Add(miparametro)

            miparametro = New ParametroXHTML
            miparametro.Codigo = "$100"
            miparametro.Valor = ""
            ' $100 is set to "rojo" when Horabon is positive. The absence check below can also set
            ' it to "rojo".
            If Horabon > HoraCero Then miparametro.Valor = "rojo"
            ListaParametros.Add(miparametro)

            ' Inci is replaced with an empty string when it is Nothing so that the Trim calls
            ' below cannot fail.
            If Inci Is Nothing Then Inci = ""
            ' The check matches when Dif is exactly minus Horatra. For example, Horatra 07:00 with
            ' Dif -07:00 matches, and so does any case where the credited time is zero. It also
            ' needs a non-zero Horatra, a zero Htratar, and an incidence that is neither of the
            ' two exempt texts.
            If -Horatra = Dif And Horatra <> HoraCero And Htratar = HoraCero And Inci.Trim <> "AUSENCIA POR ACUMULACIÓN HORARIA" And Inci.Trim <> "HORAS RECUPERABLES INASISTENCIA" Then
                ' First cannot fail here because $004 and $100 were both added earlier in this
                ' method.
                miparametro = ListaParametros.Where(Function(x As ParametroXHTML) x.Codigo = "$004").First
                miparametro.Valor = "AUSENTE"
                ' If Hora is non-zero, the row shows "FALTA PICADAS" instead of "AUSENTE".
                If Hora <> HoraCero Then miparametro.Valor = "FALTA PICADAS"
                miparametro = ListaParametros.Where(Function(x As ParametroXHTML) x.Codigo = "$100").First
                miparametro.Valor = "rojo"

            End If

            AñadeBloque(BloquesPlantilla, "DATOSHOR", ListaParametros, 17)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Records are processed in list order. Every record except the last emits its rows inside the
    ''' loop; the last one is added to the running totals and emitted after the loop. With an empty
    ''' list the loop is skipped, and one row is still emitted from whatever the shared fields
    ''' already hold.
    ''' </summary>
    Private Sub LeeAsistencias(bd As bdParlamento.parlamentoEntities, Asistencias As List(Of bdParlamento.ASISTENCIAS), BloquesPlantilla As List(Of BloquesXHTML), Persona As bdParlamento.PERSONAS, Fecha As Date, HorarioFecha As bdParlamento.EXCEPCIONESHORARIOS, Haypicadas As Boolean, Turno As String, Pfinma As Integer, Pfinta As Integer)
        Try
            Dim Contador As Integer = 0
            For Each br As bdParlamento.ASISTENCIAS In Asistencias

                Contador = Contador + 1

                If Turno.Contains("TARDE") Then Horatra = HorarioFecha.HORASTRABAJOTARDE
                ' Without punches, the scheduled hours of the shift are used and the entry and
                ' exit values are cleared.
                If Not Haypicadas Then
                    Horatra = If(Turno.Contains("TARDE"), HorarioFecha.HORASTRABAJOTARDE, HorarioFecha.HORASTRABAJOMAÑANA)
                    Hora = HoraCero
                    HOR = HoraCero
                Else
                    'controla si esta pegado — sin las modificaciones que simulen un inicio pegado— para saber si el dia anterior se ha de incrementar con el retraso a las horas teoricas oira modificar las horas teoricas 
                    If Contador > 1 Or Pfinma And Turno = "MAÑANA" Or Pfinta And Turno = "TARDE" Then
                        Horatra = HoraCero
                    Else
                        Horatra = If(Turno.Contains("TARDE"), HorarioFecha.HORASTRABAJOTARDE, HorarioFecha.HORASTRABAJOMAÑANA)
                        Hora = HoraCero
                        HOR = HoraCero
                        Maota = "" 'Para evitar poner las coletillas de mañana tarde se inicializa maota al principio de la jornada
                    End If
                End If
                ' First throws if no incidence has this IDINCIDENCIA. The Catch at the end of this
                ' method passes that exception on to the caller.
                Dim Incid As bdParlamento.INCIDENCIASCONTROLHORARIO = bd.INCIDENCIASCONTROLHORARIO.Where(Function(x) x.IDINCIDENCIA = br.IDINCIDENCIACONTROLHORARIO).First
                If Incid.ENUMERACIONES.DESCRIPCION = "NORMAL" Then
                    ' The morning column is copied into Htra only when it has a value and either
                    ' column is non-zero; otherwise Htra is zero.
                    If (br.HORASTRABAJADASMAÑANA <> HoraCero Or br.HORASTRABAJADASTARDE <> HoraCero) And br.HORASTRABAJADASMAÑANA.HasValue Then
                        Htra = br.HORASTRABAJADASMAÑANA
                        Htratar = br.HORASTRABAJADASTARDE
                    Else
                        Htra = HoraCero
                    End If
                    ' A comparison with a null Nullable gives Nothing, which If treats as False.
                    ' So a null morning column never counts as zero here. The scheduled morning
                    ' hours are used when everything is zero, or when the incidence has
                    ' COMPENSAHORASHORARIO set and Htra is still zero.
                    If (br.HORASTRABAJADASMAÑANA = HoraCero And Htra = HoraCero And br.HORASTRABAJADASTARDE = HoraCero) Or (Htra = HoraCero And Incid.COMPENSAHORASHORARIO = True) Then
                        Htra = HorarioFecha.HORASTRABAJOMAÑANA
                    End If

                    If br.HORASTRABAJADASTARDE > HoraCero Then Htratar = br.HORASTRABAJADASTARDE
                    ' HORASACOMPENSAR is used only if none of the earlier steps produced a
                    ' non-zero Htra.
                    If Incid.HORASACOMPENSAR > HoraCero And Htra = HoraCero Then Htra = Incid.HORASACOMPENSAR

                    If Turno.Contains("TARDE") Then
                        If Htra = HoraCero And Incid.COMPENSAHORASHORARIO = True Then Htra = HorarioFecha.HORASTRABAJOTARDE
                    End If

                End If
                If Incid.ENUMERACIONES.DESCRIPCION = "INASISTENCIA" Then
                    If br.HORASTRABAJADASMAÑANA = HoraCero Then
                        ' For an INASISTENCIA record with zero morning hours, the whole obligated
                        ' morning span is used. For example, 08:00 to 15:00 gives Htra 07:00 and
                        ' Horainasis -07:00.
                        Htra = HorarioFecha.OBLIGADOFINMAÑANA - HorarioFecha.OBLIGADOINICIOMAÑANA
                        Horainasis = -Htra
                    Else
                        ' A negative stored value gives its absolute value to Htra and keeps the
                        ' negative value in Horainasis. A positive value gives Htra zero. For
                        ' records of other types, Horainasis keeps whatever value it already had.
                        If br.HORASTRABAJADASMAÑANA < HoraCero Then
                            Htra = -br.HORASTRABAJADASMAÑANA
                            Horainasis = br.HORASTRABAJADASMAÑANA
                        Else
                            Htra = HoraCero
                        End If

                    End If
                End If
                ' Datoshor compares this description with its two exempt texts.
                Inci = Incid.DESCRIPCION
                Htratinc = Htratinc + Htra
                Hora = HoraCero
                HOR = HoraCero
                ' For records before the last, Dif is computed only when the record has non-zero
                ' hours. Horatra is then cleared before the rows are emitted, so those rows show a
                ' blank $005.
                If Contador < Asistencias.Count Then
                    If (br.HORASTRABAJADASMAÑANA <> HoraCero Or br.HORASTRABAJADASTARDE <> HoraCero) Then
                        Dif = Htra - Horatra
                    Else
                        Dif = HoraCero
                    End If
                    Horatra = HoraCero
                    Htrat = Htrat + Htra
                    Cabefech(BloquesPlantilla, Fecha, Persona.NIF)
                    Datoshor(BloquesPlantilla, Persona.NIF, Fecha)
                End If

            Next
            ' After the loop, the shared fields still hold the last record's values. These are
            ' added into the running totals, and that record's rows are emitted last.
            Horatrat = Horatrat + Horatra
            Htrat = Htrat + Htra
            ' Unlike inside the loop, Dif is computed here without any check. For example, Htra
            ' 06:30 and Horatra 07:00 give Dif -00:30, which Datoshor prints in $009 as "-00:30".
            Dif = Htra - Horatra
            Htratat = Htratat + Htratar
            Htratacto = Htratacto + Htratarco
            Horabont = Horabont + Horabon
            Horabonguat = Horabonguat + Horabongua
            ' Horainc is zeroed first, so Horainct gains nothing here and $010 is blank in the
            ' final row.
            Horainc = HoraCero
            Horainct = Horainct + Horainc
            Horainasist = Horainasist + Horainasis
            Dift = Dift + Dif
            Cabefech(BloquesPlantilla, Fecha, Persona.NIF)
            Datoshor(BloquesPlantilla, Persona.NIF, Fecha)
        Catch ex As Exception
            ' Unlike the Cabe* routines, this method does not show a message box; it rethrows to
            ' its caller.
            Throw
        End Try
    End Sub
    Private Function Fhad(Hora As TimeSpan) As Double
        Try
            ' Removes the colons from the TimeSpan text and scales the result. For example,
            ' 08:30:00 becomes "083000", which gives 83000 / 10000 = 8.3. Parsing uses the current
            ' culture.
            Return Double.Parse(Hora.ToString.Replace(":", "")) / 10000
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function Fdah(HoraDouble As Double) As TimeSpan
        Try
            Dim X As String = HoraDouble.ToString.Replace(",", "").PadLeft(6)
            Return Nothing

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function
End Class
