Imports System.IO
Imports System.Text
Imports bdParlamento

Namespace Capitulo1

    ''' <summary>
    ''' Chapter 1 (personnel budget) files of ucCapitulo1 (inferred; no original of GenerarFicheros exists).
    ''' Each CAPITULO1 enumeration names in VALORALFABETICO1 the data class of its file; supported:
    ''' JUBILACIONES (Jubilaciones: active persons who turn 65 in the year) and CUOTAPATRONAL (CuotaPatronal:
    ''' employer contributions of the year's SILTRA bands, per person). The file is a ";"-separated text
    ''' (ISO-8859-1) with a header line of the class' property names: folder + DESCRIPCION + " " + year + ".csv".
    ''' </summary>
    Public Module Ficheros

        ''' <summary>
        ''' Builds one file per item whose VALORALFABETICO1 names a known data class and returns the
        ''' paths in item order; items with any other value, including Nothing, are skipped and
        ''' leave no path.
        ''' </summary>
        Public Function GeneraFicheros(bd As parlamentoEntities, Items As IEnumerable(Of ENUMERACIONES), Año As Integer, Directorio As String) As List(Of String)
            Dim ficheros As New List(Of String)
            For Each item In Items
                Dim datos As IList
                ' Trimming and upper-casing let a value such as " cuotapatronal " still match.
                Select Case If(item.VALORALFABETICO1, "").Trim.ToUpperInvariant
                    Case "JUBILACIONES" : datos = ObtieneJubilaciones(bd, Año)
                    Case "CUOTAPATRONAL" : datos = ObtieneCuotaPatronal(bd, Año)
                    Case Else : Continue For
                End Select
                ' For example, DESCRIPCION "Personal" with Año 2024 gives "<Directorio>\Personal
                ' 2024.csv"; an existing file of that name is overwritten.
                Dim f = Path.Combine(Directorio, item.DESCRIPCION & " " & Año.ToString & ".csv")
                EscribeCsv(datos, f)
                ficheros.Add(f)
            Next
            Return ficheros
        End Function

        Public Function ObtieneJubilaciones(bd As parlamentoEntities, Año As Integer) As List(Of Jubilaciones)
            ' For Año 2025 this is 1960, so every person born on any day of 1960 and without
            ' FECHABAJA is taken.
            Dim nacidos = Año - 65
            ' The query is ordered in the database; the objects are built in memory after the
            ' first ToList.
            Return (From p In bd.PERSONAS
                    Where p.FECHANACIMIENTO.HasValue AndAlso p.FECHANACIMIENTO.Value.Year = nacidos AndAlso Not p.FECHABAJA.HasValue
                    Order By p.APELLIDOSNOMBRE).ToList.
                    Select(Function(p) New Jubilaciones With {.DNI = p.NIF, .NombreApellidos = p.APELLIDOSNOMBRE, .FechaNacimiento = p.FECHANACIMIENTO.Value}).ToList
        End Function

        Public Function ObtieneCuotaPatronal(bd As parlamentoEntities, Año As Integer) As List(Of CuotaPatronal)
            ' All the year's headers are loaded first, so the grouping and the sums below run in
            ' memory.
            Dim cabeceras = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.AÑONOMINA = Año).ToList
            ' One row per IDPERSONA; name and type come from the group's first header, and
            ' IMPORTEEMPRESA values that are missing count as 0.
            Return (From c In cabeceras
                    Group By c.IDPERSONA Into g = Group
                    Let p = g(0).PERSONAS
                    Select New CuotaPatronal With {
                        .DNI = p.NIF, .NombreApellidos = p.APELLIDOSNOMBRE,
                        .TipoPersona = If(g(0).TIPOPERSONA Is Nothing, "", g(0).TIPOPERSONA.DESCRIPCION),
                        .CuotaPatronal = CDbl(g.SelectMany(Function(x) x.PERIODOSSILTRA).SelectMany(Function(x) x.TRAMOSSILTRA).Sum(Function(x) x.IMPORTEEMPRESA.GetValueOrDefault))}).
                    OrderBy(Function(x) x.NombreApellidos).ToList
        End Function

        ''' <summary>
        ''' Columns follow the first element's runtime type, so every element must share it. An
        ''' empty list still creates or truncates the file, with no header line.
        ''' </summary>
        Public Sub EscribeCsv(datos As IList, Fichero As String)
            Using w As New StreamWriter(Fichero, False, Encoding.GetEncoding("ISO-8859-1"))
                If datos.Count = 0 Then Return
                Dim props = datos(0).GetType.GetProperties
                w.WriteLine(String.Join(";", props.Select(Function(x) x.Name)))
                For Each d In datos
                    w.WriteLine(String.Join(";", props.Select(Function(x) Texto(x.GetValue(d)))))
                Next
            End Using
        End Sub

        Private Function Texto(v As Object) As String
            If v Is Nothing Then Return ""
            ' For example, 5 March 1960 becomes "05/03/1960".
            If TypeOf v Is Date Then Return CDate(v).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
            ' For example, 1234.5 becomes "1234,50": comma decimal separator and no group
            ' separator.
            If TypeOf v Is Double Then Return CDbl(v).ToString("0.00", Globalization.CultureInfo.GetCultureInfo("es-ES"))
            ' Replacing ";" keeps a value inside its own column.
            Return v.ToString.Replace(";", ",")
        End Function

    End Module

End Namespace
