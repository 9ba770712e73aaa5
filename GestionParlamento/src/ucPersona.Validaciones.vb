' Validates single fields of the person edited in ucPersona when apCL raises ValidarControl,
' choosing the rule by the field name held in the sender's parent. The NIF is normalised and
' written back to the bound PERSONAS record and to teNIF. The two postal codes are checked against
' bd.PROVINCIAS and bd.CODIGOSPOSTALES, with dialogs to add a missing code or to pick among
' several municipalities. The three bank account fields are checked by their control digits.
' Problems go back through the ByRef ev argument, some postal code failures also throw, and
' changed values are signalled through ValorOriginalCambiado.
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Editors.Validation
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports norbeno.Bancos
Imports norbeno.Extensiones.StringExtensions

Imports norbeno
Imports zendaVex

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Valida el control de aplicación.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="ValidationEventArgs" /> instance containing the event data.</param>
    ''' <param name="ev">The ev.</param>
    ''' <param name="ValorOriginalCambiado">The valor original cambiado.</param>
    Private Sub ucpersona_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        ' The field settings are read from the sender's parent through late-bound access, so the
        ' parent must expose propiedadests at run time. When the result is Nothing, no field is
        ' validated and ev stays untouched.
        Dim pts As PropiedadesTS = sender.parent.propiedadests
        If pts IsNot Nothing Then
            ' The data context is taken as the PERSONAS row being edited, and every branch that
            ' writes a value back writes it to this object.
            Dim _dc As bdParlamento.PERSONAS = apCL.DataContext

            ' NombreCampo is lowered before matching, so "NIF" and "Nif" reach the same branch.
            ' Field names not listed here pass without checks.
            Select Case pts.NombreCampo.ToLower
            Case "nif"

                ' Any earlier NIF error is removed first, so a stale error does not remain once
                ' the value is empty or accepted.
                apCL.ErroresValidacion.EliminaError("nif")
                If e.Value IsNot Nothing Then
                    ' The entered value goes through CalculoLetraCif and is then cut to at most 10
                    ' characters by Acortar.
                    Dim NIFAUX As String = CalculoLetraCif(e.Value).Acortar(10)
                    ' The result is written back only when it differs from the upper-cased input,
                    ' so an already normalised NIF causes no edit.
                    If NIFAUX <> e.Value.ToString.ToUpper Then
                        _dc.NIF = NIFAUX
                        ValorOriginalCambiado = NIFAUX
                        ' teNIF is set as well, so the editor shows the normalised value instead
                        ' of what was typed.
                        teNIF.EditValue = NIFAUX
                    End If

                End If

            Case "codigopostal"
                ' Validation runs only for a non-empty value that differs from the stored
                ' CODIGOPOSTAL, so leaving an unchanged code does not reopen the dialogs below.
                ' Unlike the NIF and account fields, no earlier error is cleared here.
                If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso e.Value.ToString <> _dc.CODIGOPOSTAL Then
                    'entramos a validar...
                    Dim CP As String = e.Value.ToString

                    'validamos que el codigo postal sea de cinco digitos
                    If CP.Length <> 5 Then
                        ' Length is the only format check at this step, so "2800A" passes it. ev
                        ' is filled before the throw, so the caller gets both the error record and
                        ' the exception.
                        ev = New ErrorValidacion("codigopostal", sender, "El código postal no es correcto.", Nothing, ErrorType.Critical)
                        Throw New Exception("El código postal no es correcto")
                    End If

                    'Saquemos la provincia
                    Dim Provincia As String = CP.Substring(0, 2)
                    ' The first two characters form the province key. For "28001" the query looks
                    ' for CODIGOPROVINCIA "28" and rejects the code when no such province exists.
                    Dim prov = From x In bd.PROVINCIAS Where x.CODIGOPROVINCIA = Provincia
                    If prov.Any = False Then
                        ev = New ErrorValidacion("codigopostal", sender, "El código postal no es correcto.", Nothing, ErrorType.Critical)
                        Throw New Exception("El código postal no es correcto")
                    End If

                    Dim rv = From x In bd.CODIGOSPOSTALES Where x.CODIGOPOSTAL = CP
                    ' The match count picks the path: with no stored row the add dialog opens,
                    ' with exactly one row its municipality is taken directly, and with several
                    ' rows the user picks one.
                    Select Case rv.Count
                        Case 0
                            'No hay ninguno, hay que automatizarlo

                            Dim dxw As New dxwAgregarNuevoCodigoPostal(CP, bd)
                            Dim it = dxw.ShowDialog

                            If it Then
                                ' After the dialog is accepted, the table is queried again and
                                ' First is taken. First throws if no row with CP exists, so this
                                ' step depends on the dialog having stored one.
                                Dim dc = (From x In bd.CODIGOSPOSTALES Where x.CODIGOPOSTAL = CP).First
                                _dc.CODIGOMUNICIPIO = dc.CODIGOMUNICIPIO
                            Else
                                ' Declining the dialog sets ev without throwing, so execution goes
                                ' on to the update call after the Select.
                                ev = New ErrorValidacion("codigopostal", sender, "El código postal no es correcto.", Nothing, ErrorType.Critical)
                            End If
                        Case 1
                            Dim dc = (From x In bd.CODIGOSPOSTALES Where x.CODIGOPOSTAL = CP).First
                            _dc.CODIGOMUNICIPIO = dc.CODIGOMUNICIPIO
                        Case Else
                            'hay varios
                            Dim dxw As New dxwMunicipios(bd, CP)
                            Dim it = dxw.ShowDialog
                            If it Then
                                ' The municipality comes from the user's choice in dxwMunicipios.
                                ' Cancelling throws, and then neither CODIGOMUNICIPIO nor the
                                ' update below is touched.
                                _dc.CODIGOMUNICIPIO = dxw.CodigoMunicipio
                            Else
                                Throw New Exception("El código postal no es correcto")
                            End If
                    End Select
                    ' ActualizaPoblacionProvincia runs once CODIGOMUNICIPIO has been set, or after
                    ' a declined add dialog. Any throw above skips it.
                    _dc.ActualizaPoblacionProvincia()
                End If

            Case "codigopostalnotificaciones"
                ' Same rules as the main postal code, but compared with CODIGOPOSTALNOTIFICACIONES
                ' and written to CODIGOMUNICIPIONOTIFICACION, with "codigopostalnotificaciones" as
                ' the error key.
                If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso e.Value.ToString <> _dc.CODIGOPOSTALNOTIFICACIONES Then
                    'entramos a validar...
                    Dim CP As String = e.Value.ToString

                    'validamos que el codigo postal sea de cinco digitos
                    If CP.Length <> 5 Then
                        ev = New ErrorValidacion("codigopostalnotificaciones", sender, "El código postal no es correcto.", Nothing, ErrorType.Critical)
                        Throw New Exception("El código postal no es correcto")
                    End If

                    'Saquemos la provincia
                    Dim Provincia As String = CP.Substring(0, 2)
                    Dim prov = From x In bd.PROVINCIAS Where x.CODIGOPROVINCIA = Provincia
                    If prov.Any = False Then
                        ev = New ErrorValidacion("codigopostalnotificaciones", sender, "El código postal no es correcto.", Nothing, ErrorType.Critical)
                        Throw New Exception("El código postal no es correcto")
                    End If

                    Dim rv = From x In bd.CODIGOSPOSTALES Where x.CODIGOPOSTAL = CP
                    Select Case rv.Count
                        Case 0
                            'No hay ninguno, hay que automatizarlo

                            Dim dxw As New dxwAgregarNuevoCodigoPostal(CP, bd)
                            Dim it = dxw.ShowDialog

                            If it Then
                                Dim dc = (From x In bd.CODIGOSPOSTALES Where x.CODIGOPOSTAL = CP).First
                                _dc.CODIGOMUNICIPIONOTIFICACION = dc.CODIGOMUNICIPIO
                            Else
                                ev = New ErrorValidacion("codigopostalnotificaciones", sender, "El código postal no es correcto.", Nothing, ErrorType.Critical)
                            End If
                        Case 1
                            Dim dc = (From x In bd.CODIGOSPOSTALES Where x.CODIGOPOSTAL = CP).First
                            _dc.CODIGOMUNICIPIONOTIFICACION = dc.CODIGOMUNICIPIO
                        Case Else
                            'hay varios
                            Dim dxw As New dxwMunicipios(bd, CP)
                            Dim it = dxw.ShowDialog
                            If it Then
                                _dc.CODIGOMUNICIPIONOTIFICACION = dxw.CodigoMunicipio
                            Else
                                Throw New Exception("El código postal no es correcto")
                            End If
                    End Select
                    ' The notification variant of the update is called here, so the main address
                    ' fields are left as they are.
                    _dc.ActualizaPoblacionProvinciaNotificaciones()
                End If

            Case "cuentabancaria"

                ' The old error is cleared first, so each edit is judged afresh and a now-valid
                ' account leaves no error behind.
                apCL.ErroresValidacion.EliminaError("cuentabancaria")

                ' e.Value is compared to "" through late binding. A missing or empty value leaves
                ' the field without an error.
                If e.Value IsNot Nothing AndAlso e.Value <> "" Then
                    Dim cbc As String = e.Value
                    If cbc <> "" Then
                        ' Two input forms are accepted: a 20-character domestic account or a
                        ' 24-character IBAN. Any other length falls to the final Else.
                        If cbc.Length = 20 Then
                            'Cuenta con 20 digitos
                            Dim DigitoControl = CalcularDigitoControlBancario(cbc.Substring(0, 4), cbc.Substring(4, 4), cbc.Substring(10, 10))
                            ' In the 20-character form, positions 0-3 hold the entity, 4-7 the
                            ' branch, 8-9 the control digits and 10-19 the account. The digits are
                            ' recomputed from the other three parts, so for "12345678061234567890"
                            ' the result must equal "06".
                            If DigitoControl <> cbc.Substring(8, 2) Then
                                ev = New ErrorValidacion("cuentabancaria", sender, "El dígito de control bancario es erroneo.", Nothing, ErrorType.Critical)
                            Else
                                'Actualicemos la cuenta bancaria..
                                Dim CuentaBancaria = CalcularIBAN("ES", cbc.Substring(0, 4), cbc.Substring(4, 4), cbc.Substring(8, 2), cbc.Substring(10, 10))
                                ' A valid domestic account is turned into an IBAN with country
                                ' "ES" and stored in place of the typed value.
                                ' ValorOriginalCambiado is set to True here, a Boolean, whereas
                                ' the NIF branch passes the new string.
                                _dc.CUENTABANCARIA = CuentaBancaria
                                ValorOriginalCambiado = True
                            End If
                        ElseIf cbc.Length = 24 Then
                            'Cuenta con 24 digitos
                            Dim DigitoControl = CalcularDigitoControlBancario(cbc.Substring(4, 4), cbc.Substring(8, 4), cbc.Substring(14, 10))
                            ' In the 24-character form every part shifts by four: positions 0-1
                            ' hold the country, 2-3 the IBAN check digits, then entity 4-7, branch
                            ' 8-11, control 12-13 and account 14-23.
                            If DigitoControl <> cbc.Substring(12, 2) Then
                                ev = New ErrorValidacion("cuentabancaria", sender, "El dígito de control bancario es erroneo.", Nothing, ErrorType.Critical)
                            Else
                                Dim CuentaBancaria = CalcularIBAN(cbc.Substring(0, 2), cbc.Substring(4, 4), cbc.Substring(8, 4), cbc.Substring(12, 2), cbc.Substring(14, 10))
                                ' The IBAN is rebuilt from the typed country and parts, and its
                                ' characters 2-3 are compared with the typed check digits. This
                                ' branch only validates and writes nothing to the record.
                                If CuentaBancaria.Substring(2, 2) <> cbc.Substring(2, 2) Then
                                    ev = New ErrorValidacion("cuentabancaria", sender, "Los digitos bancarios no son válidos.", Nothing, ErrorType.Critical)
                                End If
                            End If
                        Else
                            ' Bank account checks never throw, so every account error reaches the
                            ' caller only through ev.
                            ev = New ErrorValidacion("cuentabancaria", sender, "La longitud del codigo IBAN debe ser 24 caracteres (o 20 y se calculará el IBAN).", Nothing, ErrorType.Critical)
                        End If
                    End If

                End If

            ' Same rules as cuentabancaria, with CUENTABANCARIADIPUTADO as the target and
            ' "cuentabancariadiputado" as the error key.
            Case "cuentabancariadiputado"
                apCL.ErroresValidacion.EliminaError("cuentabancariadiputado")

                If e.Value IsNot Nothing AndAlso e.Value <> "" Then
                    Dim cbc As String = e.Value
                    If cbc <> "" Then
                        If cbc.Length = 20 Then
                            'Cuenta con 20 digitos
                            Dim DigitoControl = CalcularDigitoControlBancario(cbc.Substring(0, 4), cbc.Substring(4, 4), cbc.Substring(10, 10))
                            If DigitoControl <> cbc.Substring(8, 2) Then
                                ev = New ErrorValidacion("cuentabancariadiputado", sender, "El dígito de control bancario es erroneo.", Nothing, ErrorType.Critical)
                            Else
                                'Actualicemos la cuenta bancaria..
                                Dim CuentaBancaria = CalcularIBAN("ES", cbc.Substring(0, 4), cbc.Substring(4, 4), cbc.Substring(8, 2), cbc.Substring(10, 10))
                                _dc.CUENTABANCARIADIPUTADO = CuentaBancaria
                                ValorOriginalCambiado = True
                            End If
                        ElseIf cbc.Length = 24 Then
                            'Cuenta con 24 digitos
                            Dim DigitoControl = CalcularDigitoControlBancario(cbc.Substring(4, 4), cbc.Substring(8, 4), cbc.Substring(14, 10))
                            If DigitoControl <> cbc.Substring(12, 2) Then
                                ev = New ErrorValidacion("cuentabancariadiputado", sender, "El dígito de control bancario es erroneo.", Nothing, ErrorType.Critical)
                            Else
                                Dim CuentaBancaria = CalcularIBAN(cbc.Substring(0, 2), cbc.Substring(4, 4), cbc.Substring(8, 4), cbc.Substring(12, 2), cbc.Substring(14, 10))
                                If CuentaBancaria.Substring(2, 2) <> cbc.Substring(2, 2) Then
                                    ev = New ErrorValidacion("cuentabancariadiputado", sender, "Los digitos bancarios no son válidos.", Nothing, ErrorType.Critical)
                                End If
                            End If
                        Else
                            ev = New ErrorValidacion("cuentabancariadiputado", sender, "La longitud del codigo IBAN debe ser 24 caracteres (o 20 y se calculará el IBAN).", Nothing, ErrorType.Critical)
                        End If
                    End If

                End If

            ' Same rules again, with CUENTABANCARIAPARTIDO as the target and
            ' "cuentabancariapartido" as the error key.
            Case "cuentabancariapartido"
                apCL.ErroresValidacion.EliminaError("cuentabancariapartido")

                If e.Value IsNot Nothing AndAlso e.Value <> "" Then
                    Dim cbc As String = e.Value
                    If cbc <> "" Then
                        If cbc.Length = 20 Then
                            'Cuenta con 20 digitos
                            Dim DigitoControl = CalcularDigitoControlBancario(cbc.Substring(0, 4), cbc.Substring(4, 4), cbc.Substring(10, 10))
                            If DigitoControl <> cbc.Substring(8, 2) Then
                                ev = New ErrorValidacion("cuentabancariapartido", sender, "El dígito de control bancario es erroneo.", Nothing, ErrorType.Critical)
                            Else
                                'Actualicemos la cuenta bancaria..
                                Dim CuentaBancaria = CalcularIBAN("ES", cbc.Substring(0, 4), cbc.Substring(4, 4), cbc.Substring(8, 2), cbc.Substring(10, 10))
                                _dc.CUENTABANCARIAPARTIDO = CuentaBancaria
                                ValorOriginalCambiado = True
                            End If
                        ElseIf cbc.Length = 24 Then
                            'Cuenta con 24 digitos
                            Dim DigitoControl = CalcularDigitoControlBancario(cbc.Substring(4, 4), cbc.Substring(8, 4), cbc.Substring(14, 10))
                            If DigitoControl <> cbc.Substring(12, 2) Then
                                ev = New ErrorValidacion("cuentabancariapartido", sender, "El dígito de control bancario es erroneo.", Nothing, ErrorType.Critical)
                            Else
                                Dim CuentaBancaria = CalcularIBAN(cbc.Substring(0, 2), cbc.Substring(4, 4), cbc.Substring(8, 4), cbc.Substring(12, 2), cbc.Substring(14, 10))
                                If CuentaBancaria.Substring(2, 2) <> cbc.Substring(2, 2) Then
                                    ev = New ErrorValidacion("cuentabancariapartido", sender, "Los digitos bancarios no son válidos.", Nothing, ErrorType.Critical)
                                End If
                            End If
                        Else
                            ev = New ErrorValidacion("cuentabancariapartido", sender, "La longitud del codigo IBAN debe ser 24 caracteres (o 20 y se calculará el IBAN).", Nothing, ErrorType.Critical)
                        End If
                    End If
                End If
            End Select
        End If
    End Sub


End Class
