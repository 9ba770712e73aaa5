Imports System.Net
Imports System.Net.Sockets
Imports System.IO

''' <summary>
''' Stand-in for the organisation's LDAP directory in the tests (PERSONAS.CORREOELECTRONICOLDAP reads it through
''' System.DirectoryServices): a minimal LDAPv3 server on 127.0.0.1 and a free port. It answers a bind with
''' success, a search whose filter is (employeeID=X) with the entry of X and its mail when X is known, any other
''' search with the base entry, and ends the connection on unbind. Written from what the client sends, not a full server.
''' </summary>
Public Class ServidorLdap
    Implements IDisposable

    Private ReadOnly escucha As TcpListener
    Private ReadOnly correos As Dictionary(Of String, String)

    ''' <summary>Address for the LDAP.Servidor setting: LDAP://127.0.0.1:port/DC=parlamento.</summary>
    Public ReadOnly Property Ruta As String

    Public Sub New(Correos As Dictionary(Of String, String))
        Me.correos = Correos
        escucha = New TcpListener(IPAddress.Loopback, 0)
        escucha.Start()
        Ruta = "LDAP://127.0.0.1:" & CType(escucha.LocalEndpoint, IPEndPoint).Port & "/DC=parlamento"
        Dim hilo As New Threading.Thread(AddressOf Atiende) With {.IsBackground = True}
        hilo.Start()
    End Sub

    Private Sub Atiende()
        Try
            Do
                Dim cliente = escucha.AcceptTcpClient()
                Dim h As New Threading.Thread(Sub() Conversa(cliente)) With {.IsBackground = True}
                h.Start()
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Conversa(cliente As TcpClient)
        Using cliente
            Dim s = cliente.GetStream()
            Try
                Do
                    Dim mensaje = LeeTlv(s)
                    If mensaje Is Nothing Then Return
                    Dim partes = Hijos(mensaje.Item2)
                    Dim id = partes(0).Item2
                    Dim op = partes(1)
                    Select Case op.Item1
                        ' Every bind gets success here, whatever DN and password it carries. An
                        ' LDAP server checks the credentials and can refuse them.
                        Case &H60 ' bindRequest
                            Escribe(s, id, &H61, Resultado())
                        Case &H42 ' unbindRequest
                            Return
                        Case &H63 ' searchRequest
                            Dim campos = Hijos(op.Item2)
                            Dim baseDn = Text.Encoding.UTF8.GetString(campos(0).Item2)
                            ' Only the base DN and the filter of the request are read. Scope,
                            ' limits and the requested attribute list are ignored, so a found
                            ' entry carries only mail.
                            Dim filtro = campos(6)
                            If filtro.Item1 = &HA3 Then ' equalityMatch
                                Dim f = Hijos(filtro.Item2)
                                Dim atributo = Text.Encoding.UTF8.GetString(f(0).Item2)
                                Dim valor = Text.Encoding.UTF8.GetString(f(1).Item2)
                                If atributo.Equals("employeeID", StringComparison.OrdinalIgnoreCase) AndAlso correos.ContainsKey(valor) Then
                                    Escribe(s, id, &H64, Entrada("CN=" & valor & "," & baseDn, "mail", correos(valor)))
                                End If
                            Else
                                ' Any filter other than an equality match returns the base entry
                                ' whether it matches or not. An LDAP server evaluates the filter
                                ' against its entries.
                                Escribe(s, id, &H64, Entrada(baseDn, Nothing, Nothing))
                            End If
                            Escribe(s, id, &H65, Resultado())
                        Case Else
                            Return
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' BER: (tag, contents) of the next element; Nothing at the end of the stream.
    Private Shared Function LeeTlv(s As Stream) As Tuple(Of Integer, Byte())
        Dim tag = s.ReadByte()
        If tag < 0 Then Return Nothing
        Dim l = s.ReadByte()
        If l And &H80 Then
            Dim n = l And &H7F
            l = 0
            For i = 1 To n : l = (l << 8) Or s.ReadByte() : Next
        End If
        Dim b(l - 1) As Byte
        Dim leidos = 0
        While leidos < l
            Dim r = s.Read(b, leidos, l - leidos)
            If r <= 0 Then Return Nothing
            leidos += r
        End While
        Return Tuple.Create(tag, b)
    End Function

    Private Shared Function Hijos(contenido As Byte()) As List(Of Tuple(Of Integer, Byte()))
        Dim r As New List(Of Tuple(Of Integer, Byte()))
        Using ms As New MemoryStream(contenido)
            Do
                Dim t = LeeTlv(ms)
                If t Is Nothing Then Exit Do
                r.Add(t)
            Loop
        End Using
        Return r
    End Function

    Private Shared Function Tlv(tag As Integer, contenido As Byte()) As Byte()
        Dim r As New List(Of Byte) From {CByte(tag)}
        If contenido.Length < 128 Then
            r.Add(CByte(contenido.Length))
        Else
            r.Add(&H82) : r.Add(CByte(contenido.Length >> 8)) : r.Add(CByte(contenido.Length And &HFF))
        End If
        r.AddRange(contenido)
        Return r.ToArray
    End Function

    Private Shared Function Cadena(s As String) As Byte()
        Return Tlv(&H4, Text.Encoding.UTF8.GetBytes(s))
    End Function

    ' LDAPResult: success, no matched DN, no message.
    Private Shared Function Resultado() As Byte()
        Return New Byte() {&HA, 1, 0}.Concat(Cadena("")).Concat(Cadena("")).ToArray
    End Function

    Private Shared Function Entrada(dn As String, atributo As String, valor As String) As Byte()
        Dim atributos As Byte() = {}
        If atributo IsNot Nothing Then atributos = Tlv(&H30, Cadena(atributo).Concat(Tlv(&H31, Cadena(valor))).ToArray)
        Return Cadena(dn).Concat(Tlv(&H30, atributos)).ToArray
    End Function

    Private Shared Sub Escribe(s As Stream, id As Byte(), tag As Integer, contenido As Byte())
        Dim m = Tlv(&H30, Tlv(&H2, id).Concat(Tlv(tag, contenido)).ToArray)
        s.Write(m, 0, m.Length)
        s.Flush()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        escucha.Stop()
    End Sub

End Class
