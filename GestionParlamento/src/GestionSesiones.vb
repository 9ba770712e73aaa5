Imports bdParlamento

''' <summary>
''' Attendance of deputies at a session: ucSesion's action 1 and the list of its dialog dxwAgregarDiputados,
''' moved here unchanged so that they run without WPF (the screens call them from the same place).
''' </summary>
Public Module GestionSesiones

    ''' <summary>The dialog's rows: active deputies (TIPPER.ALTOCARGO, no FECHABAJADIETAS) plus those already attending, by name.</summary>
    Public Function ObtieneDiputados(bd As parlamentoEntities, Asistentes As List(Of ASISTENCIASSESIONES)) As List(Of PERSONAS)
        Dim lp As List(Of PERSONAS)
        Dim idTipoAltoCargo As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION
        lp = (From x In bd.PERSONAS Where x.IDTIPO = idTipoAltoCargo And Not x.FECHABAJADIETAS.HasValue).ToList
        For Each asistente In Asistentes
            If Not lp.Any(Function(x) x.IDPERSONA = asistente.IDPERSONA) Then
                ' Attendees who are no longer active officials are added back so that existing
                ' attendance stays visible and can be kept or removed.
                lp.Add(bd.PERSONAS.First(Function(x) x.IDPERSONA = asistente.PERSONAS.IDPERSONA))
            End If
        Next
        ' Sorting happens after the merge so the added attendees also fall in name order.
        lp = (From x In lp Order By x.APELLIDOSNOMBRE).ToList
        Return lp
    End Function

    ''' <summary>Makes the session's attendees the deputies lp ticked in the dialog (saving is left to the screen).</summary>
    Public Sub ActualizaAsistentes(bd As parlamentoEntities, oSesion As SESIONES, lp As List(Of PERSONAS))
        ' Counts down so that, if deleting an attendee also drops it from the
        ' collection, the entries still to visit keep their index.
        For j As Integer = oSesion.ASISTENCIASSESIONES.Count - 1 To 0 Step -1
            Dim x = oSesion.ASISTENCIASSESIONES(j)
            ' Attendees the dialog no longer lists are deleted from the context;
            ' saving is left to the surrounding screen.
            If Not lp.Any(Function(p) p.IDPERSONA = x.IDPERSONA) Then
                bd.ASISTENCIASSESIONES.DeleteObject(x)
            End If
        Next

        ' IDPERSONA is set with the person: EF4 set it on Add, and the check above compares it.
        For Each persona In lp
            ' Only deputies not already attending get a new row, so existing rows
            ' are kept and none is added twice.
            If Not oSesion.ASISTENCIASSESIONES.Any(Function(x) x.IDPERSONA = persona.IDPERSONA) Then
                oSesion.ASISTENCIASSESIONES.Add(New ASISTENCIASSESIONES() With {
                    .IDPERSONA = persona.IDPERSONA,
                    .PERSONAS = bd.PERSONAS.First(Function(x) x.IDPERSONA = persona.IDPERSONA)
                })
            End If
        Next
    End Sub

End Module
