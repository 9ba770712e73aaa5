/*
 * Hosts a header/lines screen in a docked tab and drives the life cycle of its record. AbrirUcCL
 * either activates the tab already open for the same table, key and SoloUnNuevo, or builds a host
 * and runs Abre. Abre hands the host to the screen, gets its context and rights, collects its
 * grids and editors, loads the record and adds the tab. Toolbar commands arrive through
 * IAnfitrion.Boton and end in Guardar, Eliminar, RefrescaUC or the events the screen handles. Each
 * assignment of Estado reapplies ReglasBarra's toolbar rules, and a successful save or delete asks
 * the tabs listed in TagsApARefrescar to refresh.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Entity.Core.Objects;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using DevExpress.Xpf.Bars;
using DevExpress.Xpf.Core;
using DevExpress.Xpf.Docking;
using DevExpress.Xpf.Editors;
using DevExpress.Xpf.Grid;
using Microsoft.VisualBasic.CompilerServices;
using norbeno.Datos;

namespace zendaVex
{
    /// <summary>
    /// Host of a header/lines screen (IApCabLin): opens it in a tab (one per record), loads its
    /// record through its ObjectContext, and saves, deletes and adds records raising the events the
    /// screen handles.
    /// </summary>
    public class ApCabLin : IAnfitrion
    {
        /// <summary>
        /// Called with OperacionDiseñoEnum.Obtener and null to fetch the grid layouts in Abre, and
        /// through ReglasDiseño.Ejecuta to save or delete one; the host always passes "" and true
        /// for the ref arguments and does not read them back.
        /// </summary>
        public delegate byte[] Diseño(object Contexto, OperacionDiseñoEnum Operacion, string Aplicacion, ref string Configuracion, ref bool CargarDesdeWebService, byte[] DiseñoAGuardar);
        /// <summary>
        /// Receives the host and the exception from the catch blocks of AbrirUcCL, Abre's layout
        /// loading, RefrescaUC and Boton, before the error box is shown.
        /// </summary>
        public delegate void ErrorNoControlado(ApCabLin Aplicacion, Exception ex);
        public delegate void Ayuda(object Aplicacion);

        public delegate void CargadoEventHandler();
        /// <summary>
        /// Handlers cancel by setting Cancelar or report messages in MensajesError; Guardar passes
        /// both through ProcesoEdicion.Guardar and shows the messages when the save did not happen.
        /// </summary>
        public delegate void AntesGuardarEventHandler(object sender, ItemClickEventArgs e, ref bool Cancelar, ref Hashtable MensajesError);
        public delegate void DespuesGuardarEventHandler(object sender, ItemClickEventArgs e, bool Cancelar);
        public delegate void AntesEliminarEventHandler(object sender, ItemClickEventArgs e, ref bool Cancelar, ref Hashtable MensajesError);
        public delegate void DespuesEliminarEventHandler(object sender);
        public delegate void EjecutarAccionEventHandler(object sender, ItemClickEventArgs e, int idAccion);
        public delegate void ImprimirPlantillaEventHandler(object sender, ItemClickEventArgs e, int idPlantilla);
        public delegate void EnlazarEventHandler(EditGridCellData Celda, bool Defecto);
        public delegate void ValidarControlEventHandler(object sender, ValidationEventArgs e, ref ErrorValidacion ev, ref object ValorOriginalCambiado);
        /// <summary>
        /// Raised by the Estado setter only when the value differs, and by RefrescaUC with
        /// ForzarCambioEstado when it does not, so EstadoAnterior may equal EstadoNuevo.
        /// </summary>
        public delegate void EstadoCambiadoEventHandler(EstadosCablin EstadoAnterior, EstadosCablin EstadoNuevo);
        public delegate void CampoActualizadoEventHandler(object sender, DataTransferEventArgs e);

        /// <summary>The container is built and the record loaded (screens add toolbar buttons here).</summary>
        public event CargadoEventHandler Cargado;
        public event AntesGuardarEventHandler AntesGuardar;
        public event DespuesGuardarEventHandler DespuesGuardar;
        public event AntesEliminarEventHandler AntesEliminar;
        public event DespuesEliminarEventHandler DespuesEliminar;
        public event EjecutarAccionEventHandler EjecutarAccion;
        public event ImprimirPlantillaEventHandler ImprimirPlantilla;
        public event EnlazarEventHandler Enlazar;
        public event ValidarControlEventHandler ValidarControl;
        public event EstadoCambiadoEventHandler EstadoCambiado;
        public event CampoActualizadoEventHandler CampoActualizado;

        /// <summary>The main window's layout manager (the same as Comun.dm).</summary>
        public static DockLayoutManager dm { get { return Comun.dm; } set { Comun.dm = value; } }

        public IApCabLin uc { get; }
        public object DataContext { get; set; }
        public DatosConfiguracionCliente dcfg { get; set; }
        public DatosConexionCliente dcn { get; set; }
        public DatosSesionCliente dsc { get; set; }
        public int NumeroBD { get; set; }
        public string OtrosParametros { get; set; }
        /// <summary>
        /// Null means a new record; after the first save of a new record it takes the saved
        /// entity's CampoIndice value, and the Nuevo button sets it back to null.
        /// </summary>
        public object ValorCampoIndice { get; set; }
        /// <summary>
        /// Passed to Comun.RefrescaAplicaciones after each successful save or delete.
        /// </summary>
        public string[] TagsApARefrescar { get; set; }
        public DocumentGroup GrupoDocumentos { get; set; }
        public DocumentPanel DocPanel { get; set; }
        public f ContenedorCL { get; private set; }
        public ObjectContext Contexto { get; set; }
        public Permisos PermisosConcedidos { get; set; }
        public ErroresValidacion ErroresValidacion { get; set; }
        /// <summary>The grids of the screen.</summary>
        public List<tsGridControl> Lineas { get; } = new List<tsGridControl>();
        /// <summary>Do not reload when another tab saves.</summary>
        public bool DeshabilitarRefresco { get; set; }
        /// <summary>The next RefrescaUC opens a new context, so the record is read again from the database.</summary>
        public bool Refrescar { get; set; }
        /// <summary>
        /// Part of the tab id built by ReglasBarra.IdPestaña, together with the table name and
        /// ValorCampoIndice.
        /// </summary>
        public bool SoloUnNuevo { get; set; }
        /// <summary>
        /// Set only by EstableceSoloLectura and never cleared; Guardar returns at once while it is
        /// set, and it goes into the toolbar rules.
        /// </summary>
        private bool soloLectura;
        /// <summary>
        /// Cleared by CargaRegistro before it asks for the data context, so an Estado assigned by
        /// the screen meanwhile is detected and kept.
        /// </summary>
        private bool estadoFijado;
        private Diseño DelegadoDiseño;
        private Ayuda DelegadoAyuda;
        private ErrorNoControlado DelegadoErrorNoControlado;

        private EstadosCablin _Estado;
        /// <summary>The screen's state; setting it applies the rights to the toolbar and raises EstadoCambiado on a change.</summary>
        public EstadosCablin Estado
        {
            get { return _Estado; }
            set
            {
                // The setter marks the state as fixed and reapplies the toolbar even when the
                // value is unchanged; only the event depends on a change.
                var anterior = _Estado;
                _Estado = value;
                estadoFijado = true;
                AplicaBarra();
                if (anterior != value) EstadoCambiado?.Invoke(anterior, value);
            }
        }

        /// <summary>
        /// Private: hosts are created only by AbrirUcCL.
        /// </summary>
        private ApCabLin(IApCabLin Aplicacion) { uc = Aplicacion; }

        /// <summary>
        /// Opens the screen for the record ValorCampoIndice (Nothing = a new record) in a tab of
        /// DocumentGroup, or activates the tab already open for it. Errors go to
        /// FuncionErrorNoControlado and are shown.
        /// </summary>
        public static void AbrirUcCL(IApCabLin Aplicacion, DocumentGroup DocumentGroup, string[] TagsApARefrescar, DatosConfiguracionCliente dcfg, DatosConexionCliente dcn, int NumeroBD, DatosSesionCliente dsc, string OtrosParametros, object ValorCampoIndice, bool SoloUnNuevo, bool Mayusculizar = true, Ayuda FuncionAyuda = null, Diseño FuncionDiseño = null, ErrorNoControlado FuncionErrorNoControlado = null)
        {
            // OtrosParametros becomes "" when null. The delegates are stored here so that Abre and
            // the buttons can use them.
            var ap = new ApCabLin(Aplicacion)
            {
                TagsApARefrescar = TagsApARefrescar, dcfg = dcfg, dcn = dcn, NumeroBD = NumeroBD, dsc = dsc, OtrosParametros = OtrosParametros ?? "",
                ValorCampoIndice = ValorCampoIndice, SoloUnNuevo = SoloUnNuevo, GrupoDocumentos = DocumentGroup,
                DelegadoAyuda = FuncionAyuda, DelegadoDiseño = FuncionDiseño, DelegadoErrorNoControlado = FuncionErrorNoControlado
            };
            try
            {
                // Opening a key that already has a tab, for example record 5 twice, only activates
                // that tab; the host just built is dropped without calling Abre.
                if (tsUserControl.ActivaPestaña(DocumentGroup, ReglasBarra.IdPestaña(Aplicacion.NombreTablaBase, ValorCampoIndice, SoloUnNuevo))) return;
                ap.Abre();
            }
            catch (Exception ex)
            {
                // Closes any splash screen still shown, so the error box that follows appears on
                // its own.
                if (DXSplashScreen.IsActive) DXSplashScreen.Close();
                // The host passed may be half built, because Abre can stop at any step.
                FuncionErrorNoControlado?.Invoke(ap, ex);
                DXMessageBox.Show(ex.Message, "Error");
            }
        }

        private void Abre()
        {
            // The screen gets its host first, then the context and rights are read;
            // ReglasBarra.CompruebaAcceso runs before any UI is built, so an exception from it
            // ends the opening in AbrirUcCL's catch.
            uc.EstableceApCabLin(this);
            Contexto = uc.ObtieneContexto(dcn);
            PermisosConcedidos = uc.ObtienePermisos();
            ReglasBarra.CompruebaAcceso(PermisosConcedidos, uc.Titulo);

            // Search, save-and-search and select buttons are always hidden here; the design menu
            // returns only when there are grids and a design delegate, and help only when
            // FuncionAyuda was given.
            ContenedorCL = new f(this);
            ContenedorCL.btBuscar.IsVisible = false;
            ContenedorCL.btGuardarYBuscar.IsVisible = false;
            ContenedorCL.btSeleccionar.IsVisible = false;
            ContenedorCL.MenuDiseño.IsVisible = false;
            if (DelegadoAyuda == null) ContenedorCL.btAyuda.IsVisible = false;
            var control = (FrameworkElement)uc;
            ContenedorCL.contenido.Children.Add(control);
            // Must exist before any editor raises Validate and before Guardar, both of which add
            // errors to it.
            ErroresValidacion = new ErroresValidacion(ContenedorCL.lpMensajes);
            // A snapshot of the visual tree after the screen is placed. Grids are added to Lineas
            // in the order they are found, so Lineas[0], used by list deletion and export, is the
            // first grid in that order.
            foreach (var d in Arbol.Descendientes(control).ToList())
            {
                if (d is tsGridControl g)
                {
                    Lineas.Add(g);
                    // A double-click raises Enlazar with the grid's current cell and Defecto set
                    // to true.
                    g.MouseDoubleClick += (s, e) => Enlazar?.Invoke(tsUserControl.Celda(g), true);
                }
                else if (d is BaseEdit be)
                    be.Validate += Editor_Validate;
            }
            // WPF raises SourceUpdated only for bindings with NotifyOnSourceUpdated set; each one
            // becomes CampoActualizado with the control that changed.
            control.AddHandler(Binding.SourceUpdatedEvent, new EventHandler<DataTransferEventArgs>((s, e) => CampoActualizado?.Invoke(e.OriginalSource, e)));

            // The auxiliary sources are set before the record, so they already exist when the new
            // DataContext is bound.
            uc.EstableceOrigenDatosAuxiliares();
            CargaRegistro();

            // Same id as the one AbrirUcCL looks for, so a later request for this key activates
            // this tab.
            string id = ReglasBarra.IdPestaña(uc.NombreTablaBase, ValorCampoIndice, SoloUnNuevo);
            DocPanel = new DocumentPanel { Content = ContenedorCL, Caption = TituloPestaña(), ClosingBehavior = ClosingBehavior.ImmediatelyRemove };
            if (Configuracion.MostrarBotonCerrarEnPestaña) GrupoDocumentos.ClosePageButtonShowMode = ClosePageButtonShowMode.InAllTabPageHeaders;
            GrupoDocumentos.Items.Add(DocPanel);
            // Only the first host to open sets the shared manager; later hosts reuse it.
            if (dm == null) dm = LayoutItemsHelper.GetDockLayoutManager(GrupoDocumentos);
            dm?.Activate(DocPanel);
            DocPanel.Tag = id;

            // Layout errors go to the error delegate without stopping the opening, so the tab
            // stays open with default layouts.
            if (DelegadoDiseño != null && Lineas.Count > 0)
            {
                ContenedorCL.MenuDiseño.IsVisible = true;
                try
                {
                    string conf = ""; bool ws = true;
                    Arbol.CargaDiseños(DelegadoDiseño(Contexto, OperacionDiseñoEnum.Obtener, uc.GetType().ToString(), ref conf, ref ws, null), Lineas, ex => DelegadoErrorNoControlado?.Invoke(this, ex));
                }
                catch (Exception ex) { DelegadoErrorNoControlado?.Invoke(this, ex); }
            }
            // Raised only after the tab is added and the record is loaded, so handlers find the
            // toolbar and DataContext ready.
            Cargado?.Invoke();
            ContenedorCL.EstableceVisibilidadListas(PermisosConcedidos);
        }

        /// <summary>
        /// The tab's caption: the screen's ObtieneTituloPestaña, or its Titulo when that reads a record the screen has not got
        /// (the report screens ucSalHor, ucLisAusen, ucPicadasEF(incumplimiento) title their tab from a SESIONES record
        /// and have no data record).
        /// </summary>
        private string TituloPestaña()
        {
            // Only NullReferenceException and InvalidCastException fall back to Titulo; other
            // exceptions leave the method.
            try { return uc.ObtieneTituloPestaña(); }
            catch (Exception e) when (e is NullReferenceException || e is InvalidCastException) { return uc.Titulo; }
        }

        /// <summary>Loads the record ValorCampoIndice (a new one when Nothing); the state follows unless the screen set it.</summary>
        private void CargaRegistro()
        {
            // Example: with ValorCampoIndice null the state becomes Nuevo, with 5 it becomes
            // ModificandoRegistro; if ObtieneDataContext already set Estado, that state is kept
            // and only the toolbar is reapplied.
            estadoFijado = false;
            DataContext = uc.ObtieneDataContext(ValorCampoIndice);
            ((FrameworkElement)uc).DataContext = DataContext;
            if (!estadoFijado) Estado = ValorCampoIndice == null ? EstadosCablin.Nuevo : EstadosCablin.ModificandoRegistro;
            else AplicaBarra();
        }

        private void AplicaBarra()
        {
            // Skipped while the container or the rights are not yet set, such as when Estado is
            // assigned early in Abre.
            if (ContenedorCL != null && PermisosConcedidos != null)
                ContenedorCL.Aplica(ReglasBarra.ParaCabLin(_Estado, PermisosConcedidos, soloLectura, uc.Titulo));
        }

        private void Editor_Validate(object sender, ValidationEventArgs e)
        {
            // Without subscribers no validation is done.
            if (ValidarControl == null) return;
            ErrorValidacion ev = null;
            object cambiado = null;
            // An exception in the handler becomes a Critical error carrying its message, unless
            // the handler had already filled ev.
            try { ValidarControl(sender, e, ref ev, ref cambiado); }
            catch (Exception ex) { if (ev == null) ev = new ErrorValidacion(ex.Message, sender, ex.Message, null, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical); }
            if (ev != null) ErroresValidacion.AgregaError(ev, e);
        }

        /// <summary>
        /// Saves the record: AntesGuardar (which may cancel or report errors), SaveChanges of the
        /// screen's context (a new record is first added to NombreTablaBase), then DespuesGuardar.
        /// A new record then becomes the record of its tab. Returns True when nothing was saved.
        /// </summary>
        public bool Guardar(object sender = null, ItemClickEventArgs e = null, bool SinMensajes = false, bool NoRefrescar = false)
        {
            if (soloLectura) return true;
            // Commits pending grid cell edits so they reach the entities before SaveChanges.
            foreach (var g in Lineas) g.View?.CommitEditing();
            Hashtable errores;
            bool noGuardado = ProcesoEdicion.Guardar(Contexto, DataContext, uc.NombreTablaBase,
                (ref bool c, ref Hashtable m) => AntesGuardar?.Invoke(sender, e, ref c, ref m),
                () =>
                {
                    // Runs only after a successful save and clears the errors of the last failed
                    // save, which all carry the "GUARDAR:" prefix.
                    ErroresValidacion.LimpiarErrores("GUARDAR:");
                    if (_Estado == EstadosCablin.Nuevo)
                    {
                        // The new key comes from the saved entity; setting Estado then raises
                        // EstadoCambiado from Nuevo, and the tab gets the id and caption of the
                        // saved record.
                        ValorCampoIndice = ProcesoEdicion.ValorPropiedad(DataContext, uc.CampoIndice);
                        Estado = EstadosCablin.ModificandoRegistro;
                        if (DocPanel != null)
                        {
                            DocPanel.Tag = ReglasBarra.IdPestaña(uc.NombreTablaBase, ValorCampoIndice, SoloUnNuevo);
                            DocPanel.Caption = TituloPestaña();
                        }
                    }
                    DespuesGuardar?.Invoke(sender, e, false);
                }, out errores);
            if (noGuardado)
            {
                // Each error key gets the "GUARDAR:" prefix, so the next successful save removes
                // it.
                foreach (DictionaryEntry m in errores)
                    ErroresValidacion.AgregaError(new ErrorValidacion("GUARDAR:" + m.Key, uc, m.Value, null, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), null);
                // A cancel without messages shows nothing; SinMensajes suppresses the box but
                // still records the errors.
                if (!SinMensajes && errores.Count > 0) DXMessageBox.Show(Arbol.Mensajes(errores), "No se ha guardado");
            }
            else if (!NoRefrescar)
                RefrescaOtras();
            return noGuardado;
        }

        /// <summary>
        /// Deletes the record (or, on a list, the current row of the first grid): AntesEliminar,
        /// DeleteObject and SaveChanges, then DespuesEliminar. The tab of a deleted record closes.
        /// Returns True when nothing was deleted.
        /// </summary>
        public bool Eliminar(object sender = null, ItemClickEventArgs e = null)
        {
            // In Navegando with grids the current row of the first grid is deleted, otherwise the
            // record itself.
            bool lista = _Estado == EstadosCablin.Navegando && Lineas.Count > 0;
            var entidad = lista ? Lineas[0].CurrentItem : DataContext;
            // Returns true, with no events raised, when there is nothing to delete or the user
            // does not answer Yes.
            if (entidad == null) return true;
            if (DXMessageBox.Show("¿Desea eliminar el registro?", uc.Titulo, MessageBoxButton.YesNo) != MessageBoxResult.Yes) return true;
            Hashtable errores;
            bool noEliminado = ProcesoEdicion.Eliminar(Contexto, entidad,
                (ref bool c, ref Hashtable m) => AntesEliminar?.Invoke(sender, e, ref c, ref m),
                () => DespuesEliminar?.Invoke(sender), out errores);
            if (noEliminado)
            {
                // A cancel from AntesEliminar without messages returns quietly.
                if (errores.Count > 0) DXMessageBox.Show(Arbol.Mensajes(errores), "No se ha eliminado");
                return true;
            }
            // A list reloads in place; a single record's tab is removed through the shared manager
            // when it is set.
            RefrescaOtras();
            if (lista) RefrescaUC();
            else dm?.DockController.RemovePanel(DocPanel);
            return false;
        }

        /// <summary>Makes the screen read-only: no saving, deleting or adding, editors and grids locked.</summary>
        public void EstableceSoloLectura()
        {
            // The flag is set before AplicaBarra so the toolbar rules already see the read-only
            // state.
            soloLectura = true;
            foreach (var d in Arbol.Descendientes((DependencyObject)uc).ToList())
            {
                if (d is BaseEdit be) be.IsReadOnly = true;
                else if (d is tsGridControl g) g.EstableceSoloLectura();
            }
            AplicaBarra();
        }

        /// <summary>Reloads the record (from a new context when Refrescar is set) and the lookup lists.</summary>
        public void RefrescaUC(bool ForzarCambioEstado = false, bool Background = false)
        {
            try
            {
                // A new context is taken once and the flag cleared, so later reloads reuse it
                // until Refrescar is set again.
                if (Refrescar)
                {
                    Contexto = uc.ObtieneContexto(dcn);
                    Refrescar = false;
                }
                uc.EstableceOrigenDatosAuxiliares(Background);
                var anterior = _Estado;
                CargaRegistro();
                // The Estado setter has already raised the event when the state changed; this
                // covers the unchanged case.
                if (ForzarCambioEstado && anterior == _Estado) EstadoCambiado?.Invoke(anterior, _Estado);
            }
            catch (Exception ex)
            {
                DelegadoErrorNoControlado?.Invoke(this, ex);
                DXMessageBox.Show(ex.Message, "Error");
            }
        }

        private void RefrescaOtras()
        {
            // Only hosts in a tab group refresh others; the tree searched is the manager's
            // LayoutRoot, or the group when there is no manager, and this tab's id is passed
            // along.
            if (GrupoDocumentos != null)
                Comun.RefrescaAplicaciones(dm?.LayoutRoot ?? (object)GrupoDocumentos, TagsApARefrescar, DocPanel?.Tag?.ToString());
        }

        /// <summary>Maximum length of a column, from the context's model (0 when it has none).</summary>
        public static int GetMaxlenght(ObjectContext bd, string Tabla, string Campo)
        {
            // The lookup is done entirely by Metadatos.LongitudMaxima.
            return Metadatos.LongitudMaxima(bd, Tabla, Campo);
        }

        #region IAnfitrion
        IEnumerable<tsGridControl> IAnfitrion.Rejillas => Lineas;

        void IAnfitrion.Refrescar()
        {
            // Refresh requests from other tabs are ignored with DeshabilitarRefresco set, and
            // while the record is Nuevo so that the record being entered is not reloaded.
            if (!DeshabilitarRefresco && _Estado != EstadosCablin.Nuevo) RefrescaUC();
        }

        void IAnfitrion.Boton(string Nombre, object sender, ItemClickEventArgs e)
        {
            try
            {
                switch (Nombre)
                {
                    case "Nuevo":
                        // Resets the key before loading, so CargaRegistro loads with a null key
                        // and sets Nuevo; the tab's id and caption then change to those of a new
                        // record.
                        ValorCampoIndice = null;
                        uc.EstableceOrigenDatosAuxiliares();
                        CargaRegistro();
                        if (DocPanel != null) { DocPanel.Tag = ReglasBarra.IdPestaña(uc.NombreTablaBase, null, SoloUnNuevo); DocPanel.Caption = TituloPestaña(); }
                        break;
                    case "Guardar":
                        Guardar(sender, e);
                        break;
                    case "Eliminar":
                        Eliminar(sender, e);
                        break;
                    case "Actualizar":
                        // Forces a new context and an EstadoCambiado even when the state stays the
                        // same.
                        Refrescar = true;
                        RefrescaUC(true);
                        break;
                    case "Acciones":
                        // With no action chosen nothing is raised; the chosen value is converted
                        // to an integer id.
                        if (ContenedorCL.beAcciones.EditValue != null)
                            EjecutarAccion?.Invoke(sender, e, Conversions.ToInteger(ContenedorCL.beAcciones.EditValue));
                        break;
                    case "ImprimirPlantilla":
                        if (ContenedorCL.bePlantilla.EditValue != null)
                            ImprimirPlantilla?.Invoke(sender, e, Conversions.ToInteger(ContenedorCL.bePlantilla.EditValue));
                        break;
                    case "Exportar":
                        // Exports the first grid found, or null when the screen has none.
                        tsUserControl.Exporta(Lineas.FirstOrDefault());
                        break;
                    case "Ayuda":
                        DelegadoAyuda?.Invoke(this);
                        break;
                    case "GuardarDiseño":
                    case "EliminarDiseño":
                        // The design menu is only made visible in Abre when DelegadoDiseño is set;
                        // the lambda passes the operation and layout bytes chosen by ReglasDiseño.
                        ReglasDiseño.Ejecuta(Nombre, ContenedorCL.ObtieneDiseñoActual, (o, d) =>
                        {
                            string c = ""; bool ws = true;
                            return DelegadoDiseño(Contexto, o, uc.GetType().ToString(), ref c, ref ws, d);
                        });
                        break;
                }
            }
            catch (Exception ex)
            {
                // Exceptions from any button are reported to the error delegate and shown, so the
                // tab stays open.
                DelegadoErrorNoControlado?.Invoke(this, ex);
                DXMessageBox.Show(ex.Message, "Error");
            }
        }
        #endregion
    }
}
