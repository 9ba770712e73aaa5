' Turns a multi-page PDF of training certificates into individually signed, recorded and uploaded
' documents. SellaFirmaYRegistra parses each page's DNI, grade, course name, days, hours and issue
' date from fixed Spanish phrases. For each certificate not yet on file, sellarpdf stamps a copy
' of the page with date, verification code, signer, link and QR; the copy is then signed and
' recorded in FORMACION. The signed copy is uploaded over SFTP, and a VALIDACIONDOCUMENTOS row
' keeps its SHA-256 and code. ObtieneCodigoVerificacionSeguro builds that code with
' NumeroAleatorio, which draws unbiased numbers from a cryptographic generator.
Imports DevExpress.Xpf.Core
Imports bdParlamento
Imports norbeno
Imports System.IO
Imports TSpdf.Kernel.Pdf
Imports TSpdf.Kernel.Pdf.Canvas.Parser
Imports System.Text
Imports System.Security.Cryptography
Imports tsPDFUtilsCore_de.Sellado
Imports Renci.SshNet

''' <summary>The training certificates' work below ucFirmaCertificadoFormacion (no WPF type).</summary>
Public Module CertificadosFormacion

    ''' <summary>
    ''' Splits the PDF into one certificate per page, then stamps, signs, records and uploads each page not already on
    ''' file. Moved unchanged from ucFirmaCertificadoFormacion.ExtraeYSeparaPDF, whose splash screen and messages
    ''' stay there, so that it runs without WPF. Returns how many certificates were recorded; nombreCurso is the course
    ''' of the last page that had a DNI.
    ''' </summary>
    Public Function SellaFirmaYRegistra(bd As parlamentoEntities, RutaPdf As String, password As String, ByRef nombreCurso As String) As Integer
        ' The source PDF stays open for the whole loop; pages are read from pdfDocWriter and
        ' copied out one at a time, and both objects are closed after the last page.
        Dim pdfDocReader As New PdfReader(RutaPdf)

        Dim pdfDocWriter As PdfDocument
        pdfDocWriter = New PdfDocument(pdfDocReader)

        Dim footer As String

        ' Fixed local image that sellarpdf places as the page footer; if it cannot be read, no
        ' stamped file is produced.
        footer = "c:/tmp/footerRellenable.png"

        Dim contadorInserccionCertificados As Integer = 0

        ' Pages are numbered from 1, so the loop covers 1 to pageNum inclusive.
        Dim pageNum As Integer = pdfDocWriter.GetNumberOfPages()

        For numPagina = 1 To pageNum
            ' Each page gets fresh random temporary names, so the copied page, stamped page,
            ' signed page and QR image of one certificate never overwrite another's.
            Dim personalpdf As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")
            Dim parafirmarpdf As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")
            Dim sellado As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")
            Dim certpdf As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")

            Dim QR As String = norbeno.Utilidades.ObtieneFicheroAleatorio("png")

            Dim firmadocenatrada As PdfPage = pdfDocWriter.GetPage(numPagina)

            ' Every field below is located by searching this extracted text, so parsing depends on
            ' the certificate wording and on the spacing the extractor produces.
            Dim strDoc As String = PdfTextExtractor.GetTextFromPage(firmadocenatrada)


            ' IndexOf gives -1 when "DNI" is absent, making indice 3, so indice > 3 means found.
            ' For example, "DNI" at 10 gives 14, skipping the label and the character after it.
            Dim indice As Integer = strDoc.IndexOf("DNI") + 4

            ' Pages without "DNI" are skipped entirely: no record, no upload, no count.
            If indice > 3 Then

                DXSplashScreen.SetState("Generando PDF ...")


                Dim DNI As String
                ' Takes the first space-separated token after the label, minus a trailing comma:
                ' text "X1, con" gives "X1".
                DNI = strDoc.Substring(indice).Split(" ")(0).Trim().TrimEnd(",")

                Dim calificacion As Integer = 0
                Dim valorcalificacion As String = ""

                If strDoc.IndexOf("calificación del") <> -1 Then
                    ' The phrase has 16 characters, so the substring starts with the space before
                    ' the grade. Split(" ")(0) is then empty and (1) is the grade: " 75 puntos"
                    ' gives "75". Without the phrase valorcalificacion stays empty, and CDbl
                    ' throws InvalidCastException further down.
                    calificacion = strDoc.IndexOf("calificación del") + 16
                    valorcalificacion = strDoc.Substring(calificacion).Split(" ")(1)
                End If

                Dim indiceNombre As Integer = strDoc.IndexOf("denominado") + 10
                Dim indiceTitulo As Integer = strDoc.IndexOf("Actividad")
                ' The course name is everything between "denominado" (10 characters) and
                ' "Actividad", untrimmed, and it is the key used to find existing records. If
                ' "Actividad" is missing, the length is negative and Substring throws.
                Dim NombreNivelEstudio As String = strDoc.Substring(indiceNombre, indiceTitulo - indiceNombre)


                'observaciones
                Dim iObsDias As Integer = strDoc.IndexOf("días") + 5
                Dim iObsDur As Integer = strDoc.IndexOf("con una duración")
                ' Observations are the text from "días" plus 5 up to "con una duración", trimmed
                ' and without a trailing comma; they are stored as OBSERVACIONES.
                Dim ObsDias As String = strDoc.Substring(iObsDias, iObsDur - iObsDias).Trim().TrimEnd(",")

                ' Skips the 16-character phrase plus 3 more characters. When the text reads "con
                ' una duración de 20 horas", the substring is " 20 horas", token (1) is "20", and
                ' CInt converts it later.
                Dim sDurHor As String = strDoc.Substring(iObsDur + 19).Split(" ")(1)

                'fecha expedicion
                Dim iFecha As Integer = strDoc.IndexOf("en Sevilla a") + 12
                ' Tokens after the issue-date phrase: (0) day, (2) month name, (4) year. Only the
                ' year's first four characters are used, so trailing punctuation is ignored; "5 de
                ' marzo de" plus a year gives day 5, month 3.
                Dim arrFechaTextual() As String = strDoc.Substring(iFecha).Trim().Split(" ")

                Dim iMes As Integer = 0
                ' Only these lowercase month names match; any other spelling leaves iMes at 0, and
                ' the New Date below throws ArgumentOutOfRangeException.
                Select Case arrFechaTextual(2)
                    Case "enero"
                        iMes = 1
                    Case "febrero"
                        iMes = 2
                    Case "marzo"
                        iMes = 3
                    Case "abril"
                        iMes = 4
                    Case "mayo"
                        iMes = 5
                    Case "junio"
                        iMes = 6
                    Case "julio"
                        iMes = 7
                    Case "agosto"
                        iMes = 8
                    Case "septiembre"
                        iMes = 9
                    Case "octubre"
                        iMes = 10
                    Case "noviembre"
                        iMes = 11
                    Case "diciembre"
                        iMes = 12
                End Select
                ' The code has 20 to 29 characters, since NumeroAleatorio excludes its upper
                ' bound; one is drawn for every page with a DNI, including pages already recorded.
                Dim csv As String = ObtieneCodigoVerificacionSeguro(bd, 20, 30)
                Dim fechaExp As New Date(Integer.Parse(arrFechaTextual(4).Substring(0, 4)), iMes, Integer.Parse(arrFechaTextual(0)))

                ' First throws when no person has that NIF, ending the run; pages handled before
                ' it have already been saved and uploaded.
                Dim empleadosb As PERSONAS = bd.PERSONAS.First(Function(x) x.NIF = DNI)
                Dim existeFormacion As Boolean

                ' Set for every page with a DNI, recorded or not, so the caller ends up with the
                ' course of the last such page.
                nombreCurso = NombreNivelEstudio

                ' A certificate counts as already recorded when the same person has a course
                ' with the same name and issue date and its file (RUTA). Running the same PDF
                ' again therefore adds nothing, and completes a record whose upload failed.
                existeFormacion = empleadosb.FORMACION.Any(Function(x) x.FECHA_EXPEDICION = fechaExp And x.NOMBRE_CURSO = NombreNivelEstudio And x.RUTA IsNot Nothing)

                If Not existeFormacion Then

                    'Copiamos la página actual para posteriormente firmarla
                    firmadocenatrada = Nothing

                    ' The single page is copied into its own PDF; the document and the writer are
                    ' both closed so the file is complete before sellarpdf reads it.
                    Dim pdfdocCopyWriter As New PdfWriter(personalpdf)
                    Dim pdfdocCopyPages As New PdfDocument(pdfdocCopyWriter)

                    pdfDocWriter.CopyPagesTo(numPagina, numPagina, pdfdocCopyPages)

                    pdfdocCopyPages.Close()
                    pdfdocCopyWriter.Close()

                    ' Fixed signer name printed on the stamp.
                    Dim quiendicefirma As String = "Laura Martín Gómez"

                    ' sellarpdf catches every exception itself, so a stamping failure is not
                    ' reported at this point.
                    sellarpdf(personalpdf, sellado, QR, footer, quiendicefirma, fechaExp, csv)

                    'Firmamos

                    Dim firmarPdf As Byte() = System.IO.File.ReadAllBytes(System.Configuration.ConfigurationManager.AppSettings("Formacion.Certificado"))

                    ' The caller's password opens the certificate whose bytes were just read from
                    ' the file named by the Formacion.Certificado app setting, read again for
                    ' every page.
                    Dim ContraseñaFichero As String = password

                    Dim s As New MemoryStream(firmarPdf)
                    Dim d As New MemoryStream

                    ' Signs the stamped file with the certificate stream s and writes the signed
                    ' result to certpdf, with a fixed reason, contact and location.
                    TSpdfUtils.Firmas.FirmaPDF(s, ContraseñaFichero, "", sellado, certpdf, "CERTIFICADO CURSO ", "formacion@organismo.example", "SEVILLA", False, True, "")


                    ' Hash of the exact signed bytes, kept in the validation row; the upload
                    ' stream below is built from the same file, so the stored hash matches the
                    ' uploaded copy.
                    Dim hashformacion As String = norbeno.crypt.SHA256(File.ReadAllBytes(certpdf))

                    Dim segundoStream As New MemoryStream(File.ReadAllBytes(certpdf))

                    ' The first SaveChanges assigns IDFORMACION, which the remote file name
                    ' and RUTA need. The record must be saved before the upload; a record left
                    ' without RUTA by a failed upload is taken again.
                    Dim registro As FORMACION = empleadosb.FORMACION.FirstOrDefault(Function(x) x.FECHA_EXPEDICION = fechaExp And x.NOMBRE_CURSO = NombreNivelEstudio)
                    ' Any match here has no RUTA, since a match with RUTA would have skipped the
                    ' page, so only an unfinished record is reused.
                    If registro Is Nothing Then registro = New FORMACION : empleadosb.FORMACION.Add(registro)

                    registro.DURACION = CInt(sDurHor)
                    registro.APROVECHAMIENTO = False
                    ' A grade of 50 or more marks the course as passed with benefit: "75" gives
                    ' True, "40" False. CDbl reads the grade in the current culture.
                    If CDbl(valorcalificacion) >= 50 Then
                        registro.APROVECHAMIENTO = True
                    End If
                    registro.OFICIAL = True
                    registro.FECHA_EXPEDICION = fechaExp
                    registro.NOMBRE_CURSO = NombreNivelEstudio
                    registro.CENTRO = "ORGANISMO DE EJEMPLO"
                    registro.OBSERVACIONES = ObsDias
                    bd.SaveChanges()

                    ' Files go under a fixed environment folder. For IDFORMACION 42 the remote
                    ' path is "preproduccion/registrodepersonal/formacion/42.pdf", while RUTA
                    ' keeps only "/formacion/42.pdf".
                    Dim ambiente = "PREPRODUCCION"
                    Dim rutabase = ambiente.ToLower() & "/" & "registrodepersonal"

                    Dim ficheroRemoto = rutabase & "/" & "formacion" & "/" & registro.IDFORMACION.ToString & ".pdf"

                    ' Connection settings come from the database. If Connect or UploadFile throws,
                    ' Disconnect is not reached and RUTA stays empty, so the next run takes the
                    ' record again.
                    Dim clienteSftp As SftpClient = bdParlamento.Utilidades.ConectaServidorSftp(bd)
                    clienteSftp.Connect()
                    clienteSftp.UploadFile(segundoStream, ficheroRemoto)
                    clienteSftp.Disconnect()


                    ' RUTA and the validation row are committed together by the SaveChanges below.
                    registro.RUTA = "/" & "formacion" & "/" & registro.IDFORMACION.ToString & ".pdf"

                    Dim vd As VALIDACIONDOCUMENTOS = New VALIDACIONDOCUMENTOS With {.HASHFICHERO = hashformacion, .RUTAFICHERO = registro.RUTA}

                    ' First throws if the TIPDOCVAL.FORMACION enumeration is missing, and by then
                    ' the file has already been uploaded.
                    vd.IDTIPODOCUMENTO = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPDOCVAL.FORMACION").IDENUMERACION
                    vd.CSV = csv

                    ' Added through the context by entity set name.
                    bd.AddObject("VALIDACIONDOCUMENTOS", vd)
                    bd.SaveChanges()
                    ' Counted only after the record, the upload and the validation row have all
                    ' succeeded.
                    contadorInserccionCertificados += 1

                End If

            End If

        Next numPagina

        ' The source document is closed before the reader it was built on.
        pdfDocWriter.Close()
        pdfDocReader.Close()
        Return contadorInserccionCertificados
    End Function

    ''' <summary>
    ''' Builds stamps for page 1 of ficheroDestino: the issue date, the CSV, a fixed legend, the
    ''' signer, the validation link and an empty bold underlined text. It adds the footer image and
    ''' a QR of the same link, and SellaPDF writes the stamped copy to ficherosellado. All positions
    ''' are absolute page coordinates.
    ''' </summary>
    Private Sub sellarpdf(ficheroDestino As String, ficherosellado As String, ficheroQR As String, ficheroFooter As String, quienFirma As String, fechaexpedicion As Date, CSV As String)



        Try

            'sellados
            Dim sello As New ImagenEnPdf
            Dim ListadoSellosPdf As New List(Of tsPDFUtilsCore_de.Sellado.TextoEnPdf)
            Dim listadoImagenesPdf As New List(Of tsPDFUtilsCore_de.Sellado.ImagenEnPdf)

            Dim sellada12 As New TextoEnPdf


            Dim sellada13 As New TextoEnPdf
            Dim sellada8 As New TextoEnPdf
            Dim sellada9 As New TextoEnPdf
            Dim sellada10 As New TextoEnPdf
            Dim sellada11 As New TextoEnPdf

            ' Date.ToString follows the current culture and includes the time of day.
            sellada11.Texto = fechaexpedicion.ToString

            sellada11.Fuente = FuenteEnum.HELVETICA
            sellada11.TamañoFuente = 7
            sellada11.Color = System.Drawing.Color.Black
            sellada11.Transparencia = 1.0
            sellada11.EsquinaReferencia = 0
            sellada11.AnguloRotacion = 0
            sellada11.Alineamiento = 0 ''izquierda
            sellada11.DistanciaDesdeX = 682
            sellada11.DistanciaDesdeY = 73
            sellada11.PaginaInicio = 1
            sellada11.PaginaFin = 1
            ListadoSellosPdf.Add(sellada11)

            ' The CSV printed in the middle of the footer; the link text and the QR below append
            ' this same value.
            sellada12.Texto = CSV

            sellada12.Fuente = FuenteEnum.HELVETICA
            sellada12.TamañoFuente = 8
            sellada12.Color = System.Drawing.Color.Black
            sellada12.Transparencia = 1.0
            sellada12.EsquinaReferencia = 0
            sellada12.AnguloRotacion = 0
            sellada12.Alineamiento = 2 ''centrado
            sellada12.DistanciaDesdeX = 380
            sellada12.DistanciaDesdeY = 73
            sellada12.PaginaInicio = 1
            sellada12.PaginaFin = 1
            ListadoSellosPdf.Add(sellada12)


            sellada8.Texto = "Este documento incorpora firma electrónica reconocida"

            sellada8.Fuente = FuenteEnum.HELVETICA
            sellada8.TamañoFuente = 7
            sellada8.Color = System.Drawing.Color.Black
            sellada8.Transparencia = 1.0
            sellada8.EsquinaReferencia = 0
            sellada8.AnguloRotacion = 0
            sellada8.Alineamiento = 2 ''centrado
            sellada8.DistanciaDesdeX = 320
            sellada8.DistanciaDesdeY = 60
            sellada8.PaginaInicio = 1
            sellada8.PaginaFin = 1
            ListadoSellosPdf.Add(sellada8)

            sellada9.Texto = quienFirma


            sellada9.Fuente = FuenteEnum.HELVETICA
            sellada9.TamañoFuente = 7
            sellada9.Color = System.Drawing.Color.Black
            sellada9.Transparencia = 1.0
            sellada9.EsquinaReferencia = 0
            sellada9.AnguloRotacion = 0
            sellada9.Alineamiento = 0 ''izquierdo
            sellada9.DistanciaDesdeX = 320
            sellada9.DistanciaDesdeY = 47
            sellada9.PaginaInicio = 1
            sellada9.PaginaFin = 1
            ListadoSellosPdf.Add(sellada9)

            ' The printed link and the QR carry the same CSV query value, so either one leads to
            ' the same check.
            sellada10.Texto = "https://prewebempleado.organismo.example/validarCSV.aspx?csv=" & sellada12.Texto
            sellada10.Fuente = FuenteEnum.HELVETICA
            sellada10.TamañoFuente = 7
            sellada10.Color = System.Drawing.Color.Black
            sellada10.Transparencia = 1.0
            sellada10.EsquinaReferencia = 0
            sellada10.AnguloRotacion = 0
            sellada10.Alineamiento = 2 ''centrado
            sellada10.DistanciaDesdeX = 385
            sellada10.DistanciaDesdeY = 34
            sellada10.PaginaInicio = 1
            sellada10.PaginaFin = 1
            ListadoSellosPdf.Add(sellada10)

            sellada13.Texto = ""
            sellada13.TipoTexto = TipoTextoEnum.Subrayado
            sellada13.Fuente = FuenteEnum.HELVETICA_BOLD
            sellada13.TamañoFuente = 7
            sellada13.Color = System.Drawing.Color.Black
            sellada13.Transparencia = 1.0
            sellada13.EsquinaReferencia = 0
            sellada13.AnguloRotacion = 0
            sellada13.Alineamiento = 0 ''izquierdo
            sellada13.DistanciaDesdeX = 690
            sellada13.DistanciaDesdeY = 34
            sellada13.PaginaInicio = 1
            sellada13.PaginaFin = 1
            ListadoSellosPdf.Add(sellada13)

            Dim footer As New ImagenEnPdf
            listadoImagenesPdf.Add(footer)

            ' A missing footer file makes ReadAllBytes throw, the Catch below swallows it,
            ' SellaPDF is never called and ficherosellado is not written.
            footer.Imagen = System.IO.File.ReadAllBytes(ficheroFooter)
            footer.EsquinaReferencia = 0
            footer.EscalaHorizontal = 790
            footer.EscalaVertical = 700
            footer.Transparencia = 1.0
            footer.CoordenadaX = 26
            footer.CoordenadaY = 26
            footer.AnguloRotacion = 0

            footer.PaginaInicio = 1
            footer.PaginaFin = 1

            Dim imagen45 As New QR
            imagen45.url = "https://prewebempleado.organismo.example/validarCSV.aspx?csv=" & sellada12.Texto
            imagen45.urlGuardarImgQr = ficheroQR
            imagen45.esquinaReferencia = EsquinaEnum.InferiorIzquierdaVisor
            imagen45.colorFondo = System.Drawing.Color.White
            imagen45.colorFigura = System.Drawing.Color.Black
            imagen45.ejeX = 80
            imagen45.ejeY = 32
            imagen45.anguloRotacion = 0
            imagen45.alturaImagen = 50
            imagen45.anchoImagen = 50
            imagen45.paginaInicio = 1
            imagen45.paginaFin = 5
            imagen45.mostrarCodeText = False

            Dim stFirma As MemoryStream
            stFirma = New MemoryStream(System.IO.File.ReadAllBytes(ficheroDestino))

            ' Reads ficheroDestino and writes the stamped copy to ficherosellado with all texts,
            ' the footer and the QR.
            SellaPDF(ficheroDestino, ficherosellado, ListadoSellosPdf, listadoImagenesPdf, imagen45)

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Draws codes of random length in [minCharacters, maxCharacters) until one is not used by any
    ''' VALIDACIONDOCUMENTOS row; each attempt queries the database.
    ''' </summary>
    Private Function ObtieneCodigoVerificacionSeguro(bd As parlamentoEntities, minCharacters As Integer, maxCharacters As Integer) As String
        Dim CSV As String

        ' Caracteres permitidos en el codigo de verificación
        Dim allowedChars As String = "ABCDEFGHIJKLMNPQRSTUVWXYZ123456789"

        CSV = ""

        Do
            ' Static, so one generator is created on the first call and reused by every later call
            ' in the process.
            Static rd As RandomNumberGenerator = RandomNumberGenerator.Create()
            Dim aleatorio = NumeroAleatorio(rd, minCharacters, maxCharacters)
            Dim sb As New StringBuilder()
            For i As Integer = 1 To aleatorio
                ' Index 0 to 33 over the 34 allowed characters, which leave out letter O and digit
                ' 0.
                Dim idx As Integer = NumeroAleatorio(rd, 0, allowedChars.Length)
                sb.Append(allowedChars.Substring(idx, 1))
            Next

            CSV = sb.ToString()

        Loop Until Not bd.VALIDACIONDOCUMENTOS.Any(Function(x) x.CSV = CSV)


        Return CSV

    End Function

    ''' <summary>
    ''' Returns a value in [minValor, maxValor), or minValor when the range is empty or inverted.
    ''' </summary>
    Private Function NumeroAleatorio(rng As RandomNumberGenerator, minValor As Integer, maxValor As Integer) As Integer
        If maxValor <= minValor Then Return minValor
        Dim rango As UInteger = CUInt(maxValor - minValor)
        ' Rejection sampling: limite is the largest multiple of rango that fits in a UInteger, so
        ' values at or above it are redrawn and every remainder is equally likely. For rango 34,
        ' MaxValue Mod 34 is 17, limite is 4294967278 = 34 × 126322567, and the 18 values from
        ' limite up are rejected.
        Dim limite As UInteger = UInteger.MaxValue - (UInteger.MaxValue Mod rango)
        Dim bytes(3) As Byte
        Dim valor As UInteger
        Do
            rng.GetBytes(bytes)
            valor = BitConverter.ToUInt32(bytes, 0)
        Loop While valor >= limite
        ' Adds the remainder to minValor: rango 10 with valor 4294967283 gives minValor + 3.
        Return minValor + CInt(valor Mod rango)
    End Function

End Module
