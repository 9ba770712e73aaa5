Imports System.Data.Entity.Core.Objects

' Entity sets that the program reads and that parlamentoEntities.Context.vb lacks, in the same style.
Partial Public Class parlamentoEntities

    ''' <summary>
    ''' Each backing field stays Nothing until its property is first read. From then on it holds the
    ''' one ObjectSet that this context hands back on every later read.
    ''' </summary>
    Private _CURSOS As ObjectSet(Of CURSOS)
    Private _ENLACES As ObjectSet(Of ENLACES)
    Private _GRUPOSINCIDENCIAS As ObjectSet(Of GRUPOSINCIDENCIAS)
    Private _HORARIOSCURSOS As ObjectSet(Of HORARIOSCURSOS)
    Private _MAPEOSUSUARIOS As ObjectSet(Of MAPEOSUSUARIOS)
    Private _PERIODOS As ObjectSet(Of PERIODOS)
    Private _PERSONASCURSOS As ObjectSet(Of PERSONASCURSOS)
    Private _PROFESORESCURSOS As ObjectSet(Of PROFESORESCURSOS)
    ''' <summary>
    ''' SALAS and SERVICIOS follow the same pattern as the other sets.
    ''' </summary>
    Private _SALAS As ObjectSet(Of SALAS)
    Private _SERVICIOS As ObjectSet(Of SERVICIOS)
    Private _SUBGRUPOSINCIDENCIAS As ObjectSet(Of SUBGRUPOSINCIDENCIAS)
    Private _TIPOSESTADOSASISTENCIA As ObjectSet(Of TIPOSESTADOSASISTENCIA)
    ''' <summary>
    ''' Every field here is paired with one property and one AddTo method below, and all of them use
    ''' the same entity set name.
    ''' </summary>
    Private _VALIDACIONDOCUMENTOS As ObjectSet(Of VALIDACIONDOCUMENTOS)

    ''' <summary>
    ''' The getter builds its set on first access, so a context that never reads CURSOS never
    ''' creates it. The string passed in must name an entity set of this context's model whose
    ''' element type is CURSOS.
    ''' </summary>
    Public ReadOnly Property CURSOS() As ObjectSet(Of CURSOS)
        Get
            ' The entity set name is written as text. If a set is renamed in the model, this
            ' literal and the matching one in AddToCURSOS must change with it.
            If _CURSOS Is Nothing Then _CURSOS = Me.CreateObjectSet(Of CURSOS)("CURSOS")
            ' Later reads return the cached instance, so queries and AddObject calls on bd.CURSOS
            ' all go through the same set of this context.
            Return _CURSOS
        End Get
    End Property
    Public ReadOnly Property ENLACES() As ObjectSet(Of ENLACES)
        Get
            If _ENLACES Is Nothing Then _ENLACES = Me.CreateObjectSet(Of ENLACES)("ENLACES")
            Return _ENLACES
        End Get
    End Property
    Public ReadOnly Property GRUPOSINCIDENCIAS() As ObjectSet(Of GRUPOSINCIDENCIAS)
        Get
            If _GRUPOSINCIDENCIAS Is Nothing Then _GRUPOSINCIDENCIAS = Me.CreateObjectSet(Of GRUPOSINCIDENCIAS)("GRUPOSINCIDENCIAS")
            Return _GRUPOSINCIDENCIAS
        End Get
    End Property
    Public ReadOnly Property HORARIOSCURSOS() As ObjectSet(Of HORARIOSCURSOS)
        Get
            If _HORARIOSCURSOS Is Nothing Then _HORARIOSCURSOS = Me.CreateObjectSet(Of HORARIOSCURSOS)("HORARIOSCURSOS")
            Return _HORARIOSCURSOS
        End Get
    End Property
    Public ReadOnly Property MAPEOSUSUARIOS() As ObjectSet(Of MAPEOSUSUARIOS)
        Get
            If _MAPEOSUSUARIOS Is Nothing Then _MAPEOSUSUARIOS = Me.CreateObjectSet(Of MAPEOSUSUARIOS)("MAPEOSUSUARIOS")
            Return _MAPEOSUSUARIOS
        End Get
    End Property
    ''' <summary>
    ''' PERIODOS is a separate set from the PERIODOSSILTRA set used in the tests.
    ''' </summary>
    Public ReadOnly Property PERIODOS() As ObjectSet(Of PERIODOS)
        Get
            If _PERIODOS Is Nothing Then _PERIODOS = Me.CreateObjectSet(Of PERIODOS)("PERIODOS")
            Return _PERIODOS
        End Get
    End Property
    Public ReadOnly Property PERSONASCURSOS() As ObjectSet(Of PERSONASCURSOS)
        Get
            If _PERSONASCURSOS Is Nothing Then _PERSONASCURSOS = Me.CreateObjectSet(Of PERSONASCURSOS)("PERSONASCURSOS")
            Return _PERSONASCURSOS
        End Get
    End Property
    Public ReadOnly Property PROFESORESCURSOS() As ObjectSet(Of PROFESORESCURSOS)
        Get
            If _PROFESORESCURSOS Is Nothing Then _PROFESORESCURSOS = Me.CreateObjectSet(Of PROFESORESCURSOS)("PROFESORESCURSOS")
            Return _PROFESORESCURSOS
        End Get
    End Property
    Public ReadOnly Property SALAS() As ObjectSet(Of SALAS)
        Get
            If _SALAS Is Nothing Then _SALAS = Me.CreateObjectSet(Of SALAS)("SALAS")
            Return _SALAS
        End Get
    End Property
    Public ReadOnly Property SERVICIOS() As ObjectSet(Of SERVICIOS)
        Get
            If _SERVICIOS Is Nothing Then _SERVICIOS = Me.CreateObjectSet(Of SERVICIOS)("SERVICIOS")
            Return _SERVICIOS
        End Get
    End Property
    Public ReadOnly Property SUBGRUPOSINCIDENCIAS() As ObjectSet(Of SUBGRUPOSINCIDENCIAS)
        Get
            If _SUBGRUPOSINCIDENCIAS Is Nothing Then _SUBGRUPOSINCIDENCIAS = Me.CreateObjectSet(Of SUBGRUPOSINCIDENCIAS)("SUBGRUPOSINCIDENCIAS")
            Return _SUBGRUPOSINCIDENCIAS
        End Get
    End Property
    ''' <summary>
    ''' The property name, the field name, the type and the set name string are all the same word.
    ''' Keep all four in step when copying this block for a new set.
    ''' </summary>
    Public ReadOnly Property TIPOSESTADOSASISTENCIA() As ObjectSet(Of TIPOSESTADOSASISTENCIA)
        Get
            If _TIPOSESTADOSASISTENCIA Is Nothing Then _TIPOSESTADOSASISTENCIA = Me.CreateObjectSet(Of TIPOSESTADOSASISTENCIA)("TIPOSESTADOSASISTENCIA")
            Return _TIPOSESTADOSASISTENCIA
        End Get
    End Property
    ''' <summary>
    ''' VALIDACIONDOCUMENTOS is the last of the thirteen sets declared in this file.
    ''' </summary>
    Public ReadOnly Property VALIDACIONDOCUMENTOS() As ObjectSet(Of VALIDACIONDOCUMENTOS)
        Get
            If _VALIDACIONDOCUMENTOS Is Nothing Then _VALIDACIONDOCUMENTOS = Me.CreateObjectSet(Of VALIDACIONDOCUMENTOS)("VALIDACIONDOCUMENTOS")
            Return _VALIDACIONDOCUMENTOS
        End Get
    End Property
    ''' <summary>
    ''' AddToCURSOS does the same as bd.CURSOS.AddObject: the entity is marked Added and is inserted
    ''' on the next SaveChanges. Related entities reachable through its navigation properties that
    ''' the context does not yet track are added with it.
    ''' </summary>
    Public Sub AddToCURSOS(ByVal cURSOS As CURSOS)
        ' The set name string here must match the one in the CURSOS getter. Otherwise the entity
        ' is added to a different set, or the call fails.
        AddObject("CURSOS", cURSOS)
    End Sub
    Public Sub AddToENLACES(ByVal eNLACES As ENLACES)
        AddObject("ENLACES", eNLACES)
    End Sub
    Public Sub AddToGRUPOSINCIDENCIAS(ByVal gRUPOSINCIDENCIAS As GRUPOSINCIDENCIAS)
        AddObject("GRUPOSINCIDENCIAS", gRUPOSINCIDENCIAS)
    End Sub
    Public Sub AddToHORARIOSCURSOS(ByVal hORARIOSCURSOS As HORARIOSCURSOS)
        AddObject("HORARIOSCURSOS", hORARIOSCURSOS)
    End Sub
    Public Sub AddToMAPEOSUSUARIOS(ByVal mAPEOSUSUARIOS As MAPEOSUSUARIOS)
        AddObject("MAPEOSUSUARIOS", mAPEOSUSUARIOS)
    End Sub
    ''' <summary>
    ''' Like the others, AddToPERIODOS only touches the context; nothing reaches the database until
    ''' SaveChanges.
    ''' </summary>
    Public Sub AddToPERIODOS(ByVal pERIODOS As PERIODOS)
        AddObject("PERIODOS", pERIODOS)
    End Sub
    Public Sub AddToPERSONASCURSOS(ByVal pERSONASCURSOS As PERSONASCURSOS)
        AddObject("PERSONASCURSOS", pERSONASCURSOS)
    End Sub
    Public Sub AddToPROFESORESCURSOS(ByVal pROFESORESCURSOS As PROFESORESCURSOS)
        AddObject("PROFESORESCURSOS", pROFESORESCURSOS)
    End Sub
    Public Sub AddToSALAS(ByVal sALAS As SALAS)
        AddObject("SALAS", sALAS)
    End Sub
    Public Sub AddToSERVICIOS(ByVal sERVICIOS As SERVICIOS)
        AddObject("SERVICIOS", sERVICIOS)
    End Sub
    Public Sub AddToSUBGRUPOSINCIDENCIAS(ByVal sUBGRUPOSINCIDENCIAS As SUBGRUPOSINCIDENCIAS)
        AddObject("SUBGRUPOSINCIDENCIAS", sUBGRUPOSINCIDENCIAS)
    End Sub
    Public Sub AddToTIPOSESTADOSASISTENCIA(ByVal tIPOSESTADOSASISTENCIA As TIPOSESTADOSASISTENCIA)
        AddObject("TIPOSESTADOSASISTENCIA", tIPOSESTADOSASISTENCIA)
    End Sub
    ''' <summary>
    ''' The AddTo methods take the entity itself. Passing Nothing or an entity that another context
    ''' already tracks is left to AddObject to reject.
    ''' </summary>
    Public Sub AddToVALIDACIONDOCUMENTOS(ByVal vALIDACIONDOCUMENTOS As VALIDACIONDOCUMENTOS)
        AddObject("VALIDACIONDOCUMENTOS", vALIDACIONDOCUMENTOS)
    End Sub

End Class
