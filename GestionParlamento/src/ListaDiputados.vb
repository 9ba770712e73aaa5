Imports System.Data.Entity
Imports bdParlamento

''' <summary>The deputies list (ucDiputados): its rows and its permissions by menu parameter, moved unchanged out of
''' the screen so that they run without WPF.</summary>
Public Module ListaDiputados

    ''' <summary>The deputies (TIPPER.ALTOCARGO) by surname and name: those whose allowances have not ended
    ''' (FECHABAJADIETAS) unless PersonalBaja; Nothing when the type is missing.</summary>
    Public Function ObtieneRegistros(bd As parlamentoEntities, PersonalBaja As Boolean) As List(Of PERSONAS)
        Try
            ' If no enumeration has code TIPPER.ALTOCARGO, First throws InvalidOperationException
            ' and the function returns Nothing.
            Dim idTipoAltoCargo = (From x In bd.ENUMERACIONES
                       Where x.CODIGO = "TIPPER.ALTOCARGO"
                       Select x.IDENUMERACION).First

            Dim diputados As IQueryable(Of PERSONAS)
            If Not PersonalBaja Then
                ' Active members are those with no FECHABAJADIETAS or one later than now. The
                ' Includes load related data in the same query for the grid columns.
                diputados = (From p In bd.PERSONAS
                      Where (p.FECHABAJADIETAS Is Nothing OrElse p.FECHABAJADIETAS = Nothing Or p.FECHABAJADIETAS > Now()) AndAlso p.IDTIPO = idTipoAltoCargo
                      Order By p.APELLIDOS, p.NOMBRE
                      ).Include("ENUMERACIONES3").Include("SITUACIONACTUALIRPF").Include("MUNICIPIOS.PROVINCIAS")
            Else
                ' Including those who left means filtering only by type.
                diputados = (From p In bd.PERSONAS
                      Where p.IDTIPO = idTipoAltoCargo
                      Order By p.APELLIDOS, p.NOMBRE
                      ).Include("ENUMERACIONES3").Include("SITUACIONACTUALIRPF").Include("MUNICIPIOS.PROVINCIAS")
            End If

            Return diputados.ToList
        Catch exo As InvalidOperationException
            Return Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>AP.ADMINISTRATIVOS permissions of the user, without creating or deleting when the menu parameter
    ''' (OtrosParametros) names tarjetas or controlhorario.</summary>
    Public Function ObtienePermisos(bd As parlamentoEntities, OtrosParametros As String, idUsuario As Integer) As zendaVex.Permisos
        ' In the tarjetas and controlhorario modes, creating and deleting are turned off;
        ' otherwise the AP.ADMINISTRATIVOS permissions apply unchanged.
        If OtrosParametros.ToLower.Contains("tarjetas") Then
            Dim permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", idUsuario)
            permisos.Eliminar = False
            permisos.Nuevos = False
            Return permisos
        Else
            If OtrosParametros.ToLower.Contains("controlhorario") Then
                Dim permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", idUsuario)
                permisos.Eliminar = False
                permisos.Nuevos = False
                Return permisos
            Else
                Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", idUsuario)
            End If
        End If
    End Function

End Module
