/*
 * Drives the editing state of a record-editing user control and keeps its host container's
 * toolbar, status text and child controls in step with it. CambiarEstado sets the status line,
 * enables the toolbar buttons from PermisosConcedidos and makes each layout item and line grid
 * read-only or editable from its Modificable setting, which differs between modifying an existing
 * record and adding a new one. RefrescaUC reloads the data context for the current Estado, keeps
 * ContextoOc pointed at the matching ObjectContext, and then reloads secondary data. The remaining
 * members collect grid validation errors, open the search control in a new tab, show or hide the
 * print-template and action bars, and forward key presses and save notifications.
 */
using DevExpress.Xpf.Bars;
using DevExpress.Xpf.Core;
using DevExpress.Xpf.Docking;
using DevExpress.Xpf.Editors;
using DevExpress.Xpf.Editors.Settings;
using DevExpress.Xpf.Grid;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace zendaVex
{
    public abstract partial class tsUserControl : UserControl
    {
        public Boolean CambiarEstado(EstadosCablin EstadoAnterior, EstadosCablin EstadoNuevo, Boolean FuerzaCambio = false)
        {
            // In the designer there is no live container to update, so the method returns false
            // before touching _ContenedorAplicacion.
            if (DesignerProperties.GetIsInDesignMode(this))
                return false;

            Boolean cambioAplicado = false;

            try
            {
                // Nothing is applied when both states are equal unless FuerzaCambio is set.
                // RefrescaUC relies on this by passing the same state twice with force true to
                // re-apply the settings.
                if (EstadoAnterior != EstadoNuevo | FuerzaCambio == true)
                {
                    // cambioAplicado is already true for the whole switch, so each "cambioAplicado
                    // & permission" below gives the permission flag alone.
                    cambioAplicado = true;
                    switch (EstadoNuevo)
                    {
                        case EstadosCablin.ModificandoRegistro:
                        case EstadosCablin.ModificandoRegistroDesdePanel:
                            // Both modifying states share the button and read-only logic below and
                            // differ only in the status text.
                            if (EstadoNuevo == EstadosCablin.ModificandoRegistro)
                                _ContenedorAplicacion.siEstado.Content = "Operación Actual: Modificando " + DescripcionRegistro;
                            else
                                _ContenedorAplicacion.siEstado.Content = "Operación Actual: Mostrando " + DescripcionRegistro;
                            _ContenedorAplicacion.btNuevo.IsEnabled = false;
                            _ContenedorAplicacion.btGuardar.IsEnabled = cambioAplicado & PermisosConcedidos.Modificar;
                            _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = cambioAplicado & PermisosConcedidos.Modificar;
                            _ContenedorAplicacion.btEliminar.IsEnabled = cambioAplicado & PermisosConcedidos.Eliminar;
                            _ContenedorAplicacion.btNuevo.IsEnabled = cambioAplicado & PermisosConcedidos.Nuevos;
                            _ContenedorAplicacion.btActualizar.IsEnabled = true;
                            // Poner todos los controles Readonly=readonlyexistente
                            foreach (tsLayoutItem x in this.ControlesTS)
                            {
                                object valor = x.Content;
                                try
                                {
                                    // On an existing record, a field is read-only when it is
                                    // NoModificable or editable only on new records. For example,
                                    // a ModificableEnExistentes field stays editable here.
                                    NewLateBinding.LateSet(valor, null, "isreadonly", new object[] { x.PropiedadesTS.Modificable == TiposModificacion.NoModificable | x.PropiedadesTS.Modificable == TiposModificacion.ModificableEnNuevos }, null, null);
                                    // The type check is exact, so only ComboBoxEdit and ButtonEdit
                                    // themselves have their buttons toggled. Other editor types
                                    // only get IsReadOnly set.
                                    if (valor.GetType() == typeof(ComboBoxEdit) || valor.GetType() == typeof(ButtonEdit)) // Poner los botones de los combos que no hay
                                    {
                                        foreach (ButtonInfoBase bib in ((ButtonEdit)valor).Buttons)
                                        {
                                            // The button enabling reads IsReadOnly back after it
                                            // was set above, so combo and button-edit buttons are
                                            // enabled exactly when the field is editable.
                                            bib.IsEnabled = Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateGet(valor, null, "IsReadOnly", new object[] { }, null, null, null)));
                                        }
                                    }
                                }
                                catch (Exception ex)
                                {

                                }
                            }
                            foreach (tsGridControl x in (Lineas))
                            {
                                // Only Modificable and ModificableEnExistentes grids stay editable
                                // on existing records.
                                var SoloLecturaPorPropiedad = !(x.PropiedadesTS.Modificable == TiposModificacion.Modificable | x.PropiedadesTS.Modificable == TiposModificacion.ModificableEnExistentes);
                                if (SoloLecturaPorPropiedad)
                                    x.EstableceSoloLectura();
                                else
                                    x.ReEstableceValoresDefectoSoloLectura();
                                if (x.ContextMenu != null)
                                {
                                    // The delete entry is found by its Tag, using a binary text
                                    // comparison against "MI_ELIMINA". Only the first match is
                                    // updated.
                                    var menuitemelimina = x.ContextMenu.Items.Cast<MenuItem>().Where(m => Operators.ConditionalCompareObjectEqual(m.Tag, "MI_ELIMINA", false));
                                    if (menuitemelimina.Count() > 0)
                                    {
                                        MenuItem mie = menuitemelimina.First();
                                        // The grid's delete entry is enabled exactly when the grid
                                        // is editable. A read-only grid cannot have rows removed
                                        // through its context menu.
                                        mie.IsEnabled = !SoloLecturaPorPropiedad;
                                    }
                                }
                            }



                            break;
                        case EstadosCablin.Nuevo:
                            _ContenedorAplicacion.siEstado.Content = "Operacion Actual: Añadiendo " + DescripcionRegistro;
                            _ContenedorAplicacion.btNuevo.IsEnabled = cambioAplicado & PermisosConcedidos.Nuevos;
                            _ContenedorAplicacion.btGuardar.IsEnabled = true;
                            _ContenedorAplicacion.btGuardarYBuscar.IsEnabled = true;
                            _ContenedorAplicacion.btEliminar.IsEnabled = false;
                            _ContenedorAplicacion.btNuevo.IsEnabled = false;
                            _ContenedorAplicacion.btActualizar.IsEnabled = true;
                            foreach (tsLayoutItem x in this.ControlesTS)
                            {
                                try
                                {
                                    var controles = x.Content;
                                    // For a new record the rule is the mirror of the modify
                                    // branch. Fields that are NoModificable or editable only on
                                    // existing records are read-only. For example, a
                                    // ModificableEnNuevos field is editable here but not when
                                    // modifying.
                                    NewLateBinding.LateSet(controles, null, "isreadonly", new object[] { x.PropiedadesTS.Modificable == TiposModificacion.NoModificable | x.PropiedadesTS.Modificable == TiposModificacion.ModificableEnExistentes }, null, null);
                                    // As in the modify branch, ComboBoxEdit and plain ButtonEdit
                                    // buttons follow the field's read-only state.
                                    if (controles.GetType() == typeof(ComboBoxEdit) || controles.GetType() == typeof(ButtonEdit)) // Poner los botones de los combos que no hay
                                    {
                                        foreach (ButtonInfoBase bib in ((ButtonEdit)controles).Buttons)
                                        {
                                            bib.IsEnabled = Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateGet(controles, null, "IsReadOnly", new object[] { }, null, null, null)));
                                        }
                                    }
                                }
                                catch (Exception ex)
                                {

                                }
                            }
                            // Grids are editable on a new record only when Modificable or
                            // ModificableEnNuevos.
                            foreach (tsGridControl x in Lineas)
                            {
                                var SoloLecturaPorPropiedad = !(x.PropiedadesTS.Modificable == TiposModificacion.Modificable | x.PropiedadesTS.Modificable == TiposModificacion.ModificableEnNuevos);
                                if (SoloLecturaPorPropiedad)
                                    x.EstableceSoloLectura();
                                else
                                    x.ReEstableceValoresDefectoSoloLectura();
                                if (x.ContextMenu != null)
                                {
                                    var menuitemelimina = x.ContextMenu.Items.Cast<MenuItem>().Where(m => Operators.ConditionalCompareObjectEqual(m.Tag, "MI_ELIMINA", false));
                                    if (menuitemelimina.Count() > 0)
                                    {
                                        MenuItem mie = menuitemelimina.First();
                                        mie.IsEnabled = !SoloLecturaPorPropiedad;
                                    }
                                }
                            }
                            break;
                    }
                    cambioAplicado = true;


                }
                else
                {
                    cambioAplicado = false;
                }
            }
            catch (Exception ex)
            {
                // Any failure while applying the state is shown in a message box, and the method
                // reports false instead of throwing.
                Interaction.MsgBox(ex.Message, MsgBoxStyle.OkOnly, "en cambiarestado");
                cambioAplicado = false;

            }
            return cambioAplicado;
        }

        public void RefrescaUC(Boolean ForzarCambioEstado = false, Boolean Background = false)
        {
            try
            {
                // Only the three listed EstadosAplicacion values do any work. Other states fall
                // through and only clear RefrescoSolicitado.
                switch (Estado)
                {
                    case EstadosAplicacion.ModificandoRegistro:
                        {
                            // A fresh context is obtained, and ContextoOc is repointed so both
                            // references describe the same store. An ObjectContext subclass is
                            // used directly, while a DbContext subclass goes through its adapter.
                            Contexto = ObtieneBD();
                            // BaseType compares only the immediate parent type, so a context that
                            // derives through an intermediate class does not match here.
                            if (Contexto.GetType().BaseType == typeof(System.Data.Entity.Core.Objects.ObjectContext))
                                ContextoOc = (System.Data.Entity.Core.Objects.ObjectContext)Contexto;
                            else
                                EstableceContextoOcdbContext();
                            DCPrincipal(Background, false, true);
                            // Forcing with identical states re-runs CambiarEstado so buttons and
                            // read-only flags match the reloaded data.
                            if (ForzarCambioEstado == true)
                                CambiarEstado(EstadosCablin.ModificandoRegistro, EstadosCablin.ModificandoRegistro, true);
                            EstableceDataContextSecundarios(Background);
                            break;
                        }

                    // For a new record the main context is not reloaded. Only the secondary data
                    // sources are refreshed.
                    case EstadosAplicacion.Nuevo:
                        {
                            EstableceDataContextSecundarios(Background);

                            break;
                        }

                    // In this state the context is replaced but ContextoOc is left as it was.
                    case EstadosAplicacion.AplicacionSinIndice:
                        {
                            Contexto = ObtieneBD();
                            DCPrincipal(Background, false, true);
                            break;
                        }
                }
            }
            catch (Exception ex)
            {
                DXMessageBox.Show(ex.Message, "Error");
            }
            finally
            {
                // Cleared in finally, so the request flag is reset even when loading fails.
                RefrescoSolicitado = false;
            }
        }

        private void EstableceContextoOcdbContext()
        {
            // When Contexto's direct base type is not DbContext, ContextoOc keeps its previous
            // value.
            if (Contexto.GetType().BaseType == typeof(DbContext))
                ContextoOc = ((DbContext)Contexto as IObjectContextAdapter).ObjectContext;
        }


        internal EstadosAplicacion DCPrincipal(Boolean BackGround = false, Boolean FuerzaNuevo = false, Boolean Refrescar = false)
        {
            try
            {
                return EstableceDCPrincipal(BackGround, FuerzaNuevo, Refrescar);
            }
            catch (Exception ex)
            {
                {
                    // The unhandled-error delegate is notified first. The bare throw then passes
                    // the original exception and stack trace on to the caller.
                    if (DelegadoErrorNoControlado != null)
                        DelegadoErrorNoControlado(this, ex);
                    throw;
                }
            }
        }

        public f ContenedorAplicacion { get { return _ContenedorAplicacion; } }



        public void AgregaErroresTSGC(tsGridControl tsgc, Hashtable MensajesError, ValidationEventArgs e)
        {
            ErroresValidacion EV = this.ErroresValidacion;
            // The prefix "TSGC-<NumeroObjeto>:" is the same prefix that every key added below
            // starts with, so this grid's errors are grouped under one prefix.
            EV.LimpiarErrores("TSGC-" + tsgc.PropiedadesTS.NumeroObjeto + ":");
            {
                // Each Hashtable entry becomes one critical error keyed by prefix plus entry key.
                // For example, object number 3 and key "Precio" give "TSGC-3:Precio". An empty
                // table only runs the clearing call.
                foreach (DictionaryEntry item in MensajesError)
                    EV.AgregaError(new ErrorValidacion("TSGC-" + tsgc.PropiedadesTS.NumeroObjeto + ":" + item.Key, tsgc, item.Value, null, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), e);
            }
        }

        internal void LanzaBuscarNuevoRegistro(bool CerrarPanel)
        {
            // The search control is built by reflection, so Tipo_ucControlBusqueda must name a
            // tsUserControl type with a parameterless constructor.
            tsUserControl UCC = (tsUserControl)Activator.CreateInstance(Tipo_ucControlBusqueda);
            // The new tab gets this control's document group, delegates and OtrosParametros.
            UCC.AbreAplicacionEnPestaña(GrupoDocumentos, true, DelegadoAyuda, DelegadoDiseño, DelegadoErrorNoControlado, OtrosParametros);
            if (CerrarPanel)
                ApCabLin.dm.DockController.RemovePanel(docpanel);
        }

        internal void LanzaGuardarYBuscarNuevoRegistro()
        {
            tsUserControl UCC = (tsUserControl)Activator.CreateInstance(Tipo_ucControlBusqueda);
            // Same as LanzaBuscarNuevoRegistro, but the current panel always stays open.
            UCC.AbreAplicacionEnPestaña(GrupoDocumentos, true, DelegadoAyuda, DelegadoDiseño, DelegadoErrorNoControlado, OtrosParametros);
        }
        public void RellenaContextoOCDesdeDBcontext()
        {
            try
            {
                {
                    // When Contexto is not a DbContext, the as-cast yields null, reading
                    // ObjectContext throws, and the catch rethrows it wrapped with the same
                    // message.
                    ContextoOc = ((IObjectContextAdapter)(Contexto as DbContext)).ObjectContext;
                }

            }
            catch (Exception ex)
            {
                {
                    throw new Exception(ex.Message, ex);
                }

            }
        }

        private void EstableceDCSecundarios(Boolean BackGround = false)
        {
            try
            {
                // The container is disabled while secondary data loads, and the finally block
                // re-enables it even after an error.
                _ContenedorAplicacion.IsEnabled = false;
                EstableceDataContextSecundarios(BackGround);
                // The double negation reduces to this: the bar is visible only when the template
                // list has a non-null source with a nonzero Count and printing is permitted. For
                // example, two templates without Impresion leave it hidden.
                _ContenedorAplicacion.bePlantilla.IsVisible = !(!(_ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource != null && !Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(_ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource, null, "Count", new object[] { }, null, null, null), 0, false)) || !PermisosConcedidos.Impresion);
                _ContenedorAplicacion.btImprimirPlantilla.IsVisible = !(!(_ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource != null && !Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(_ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource, null, "Count", new object[] { }, null, null, null), 0, false)) || !PermisosConcedidos.Impresion);
                // The action controls need no permission. They show whenever cbAcciones has a
                // non-null source whose Count is not zero.
                _ContenedorAplicacion.beAcciones.IsVisible = !((_ContenedorAplicacion.cbAcciones.ItemsSource == null) || Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(_ContenedorAplicacion.cbAcciones.ItemsSource, null, "Count", new object[] { }, null, null, null), 0, false));
                // Count is read by late binding, so a source without a Count property throws. The
                // catch below then shows the message.
                _ContenedorAplicacion.btAcciones.IsVisible = !((_ContenedorAplicacion.cbAcciones.ItemsSource == null) || Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(_ContenedorAplicacion.cbAcciones.ItemsSource, null, "Count", new object[] { }, null, null, null), 0, false));
            }
            catch (Exception ex)
            {
                DXMessageBox.Show(ex.Message, "Error");
            }
            finally
            {
                _ContenedorAplicacion.IsEnabled = true;
            }
        }


        internal void LanzaTeclaFuncionPulsada(object sender, KeyEventArgs e)
        {
            // The delegate is copied to a local first, so the null check and the invocation see
            // the same subscriber list.
            TeclaFuncionPulsadaEventHandler TeclaFuncionPulsadaEvent = this.TeclaFuncionPulsadaEvent;
            if (TeclaFuncionPulsadaEvent != null)
                TeclaFuncionPulsadaEvent(sender, e);
        }

        private void Contexto_SavingChanges(object sender, EventArgs e)
        {
             // Each save on the context passes the document group's parent and docpanel's tag text
             // to Comun.RefrescaAplicaciones. Nothing is done when no document group is set.
             if (GrupoDocumentos!=null) zendaVex.Comun.RefrescaAplicaciones(GrupoDocumentos.Parent, null, Conversions.ToString(docpanel.Tag));
        }
    }
}
