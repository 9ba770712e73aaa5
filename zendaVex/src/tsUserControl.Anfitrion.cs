/*
 * Implements the host side of the toolbar frame for a screen: f forwards each command name to
 * Boton, which runs new, save, save-and-search, search, refresh, delete, action, export, help and
 * layout commands and reports any exception through DelegadoErrorNoControlado and a message box.
 * Saving and deleting go through ProcesoEdicion with ContextoOc, and the events (AntesGuardar,
 * DespuesGuardar, EstadoCambiado, Enlazar, EjecutarAccion, BotonNuevoPulsado) let derived screens
 * hook into these steps. ObtieneControlesTS builds the shared lists of fields, containers, grids
 * and selectable objects that the focus tracker and the layout commands read. The Estado setter
 * ties the state to the toolbar and fields through CambiarEstado.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Entity.Core.Objects;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using DevExpress.Xpf.Bars;
using DevExpress.Xpf.Core;
using DevExpress.Xpf.Docking;
using DevExpress.Xpf.Grid;

namespace zendaVex
{
    // The members of tsUserControl that its two partial files (tsUserControl.cs, nucCabLin.xaml.cs)
    // use and the screens derived from it override or handle.
    public abstract partial class tsUserControl : IAnfitrion
    {
        /// <summary>
        /// The callee receives the operation, the screen's type name and, for a save, the bytes;
        /// the two ref parameters can be changed by it, but Boton passes fresh locals and ignores
        /// what comes back.
        /// </summary>
        public delegate byte[] Diseño(object Contexto, OperacionDiseñoEnum Operacion, string Aplicacion, ref string Configuracion, ref bool CargarDesdeWebService, byte[] DiseñoAGuardar);
        public delegate void ErrorNoControlado(tsUserControl Aplicacion, Exception ex);
        public delegate void Ayuda(object Aplicacion);
        public delegate void TeclaFuncionPulsadaEventHandler(object sender, KeyEventArgs e);
        public delegate void BotonNuevoPulsadoEventHandler();
        public delegate void EnlazarEventHandler(EditGridCellData Celda, bool Defecto);
        public delegate void EjecutarAccionEventHandler(object sender, ItemClickEventArgs e, int idAccion);
        public delegate void EstadoCambiadoEventHandler(EstadosAplicacion EstadoAnterior, EstadosAplicacion EstadoNuevo);
        /// <summary>
        /// Cancelar and MensajesError are ref so a handler can stop the save and hand back
        /// messages, which Guarda then shows; OpcionGuardado is OpcionGuardar or
        /// OpcionGuardarYBuscar.
        /// </summary>
        public delegate void AntesGuardarEventHandler(object sender, ItemClickEventArgs e, ref bool Cancelar, ref Hashtable MensajesError, int OpcionGuardado);
        public delegate void DespuesGuardarEventHandler(object sender, ItemClickEventArgs e, int OpcionGuardado);

        /// <summary>OpcionGuardado of the save button.</summary>
        public const int OpcionGuardar = 0;
        /// <summary>OpcionGuardado of the save-and-search button.</summary>
        public const int OpcionGuardarYBuscar = 1;

        private TeclaFuncionPulsadaEventHandler TeclaFuncionPulsadaEvent;
        /// <summary>
        /// Explicit accessors store the handlers in TeclaFuncionPulsadaEvent so the class can
        /// invoke that field directly.
        /// </summary>
        public event TeclaFuncionPulsadaEventHandler TeclaFuncionPulsada { add { TeclaFuncionPulsadaEvent += value; } remove { TeclaFuncionPulsadaEvent -= value; } }
        /// <summary>The New button was pressed.</summary>
        public event BotonNuevoPulsadoEventHandler BotonNuevoPulsado;
        /// <summary>A row of a grid was opened (double click).</summary>
        public event EnlazarEventHandler Enlazar;
        /// <summary>
        /// Receives the idAccion chosen in the action list when the Ejecutar button is pressed.
        /// </summary>
        public event EjecutarAccionEventHandler EjecutarAccion;
        /// <summary>
        /// Raised only when Estado really changes, after the new value is stored.
        /// </summary>
        public event EstadoCambiadoEventHandler EstadoCambiado;
        public event AntesGuardarEventHandler AntesGuardar;
        public event DespuesGuardarEventHandler DespuesGuardar;

        #region Members the screens override
        public abstract void Cargado();
        public abstract EstadosAplicacion EstableceDCPrincipal(bool Background = false, bool FuerzaNuevo = false, bool Refrescar = false);
        public abstract void EstableceDataContextSecundarios(bool Background = false);
        /// <summary>Sets docpanel.Caption.</summary>
        public abstract void EstableceTitulo();
        /// <summary>The tab's Tag, e.g. "Curso.Nuevo" or "Curso.12".</summary>
        public abstract string idRegistroAplicacionActual { get; }
        public abstract string NombreTablaBase { get; }
        public abstract string DescripcionRegistro { get; }
        /// <summary>The screen's ObjectContext or DbContext.</summary>
        public abstract object ObtieneBD();
        public abstract Permisos ObtienePermisos();
        #endregion

        /// <summary>
        /// Null until a container is attached; while it is null, Estado changes skip CambiarEstado
        /// and the Acciones and design commands end in Boton's catch.
        /// </summary>
        internal f _ContenedorAplicacion;
        public DocumentPanel docpanel;
        public DocumentGroup GrupoDocumentos { get; set; }
        public string OtrosParametros { get; set; } = "";
        public object Contexto { get; set; }
        public ObjectContext ContextoOc { get; set; }
        public Permisos PermisosConcedidos { get; set; }
        public List<tsLayoutItem> ControlesTS { get; } = new List<tsLayoutItem>();
        public List<DependencyObject> ObjetosContenedores { get; } = new List<DependencyObject>();
        public List<tsGridControl> Lineas { get; } = new List<tsGridControl>();
        public List<ObjetoSeleccionable> ObjetosSeleccionables { get; set; } = new List<ObjetoSeleccionable>();
        /// <summary>The selectable control that has the focus.</summary>
        public object ObjetoActual { get; set; }
        /// <summary>The screen has a default button, so Enter is left to it.</summary>
        public bool TieneBotonDefecto { get; set; }
        public bool ValidarControles { get; set; }
        public bool HabilitarRefresco { get; set; }
        /// <summary>Another tab saved while refreshing was off.</summary>
        public bool RefrescoSolicitado { get; set; }
        /// <summary>The grid the user picks records from (list screens).</summary>
        public tsGridControl GridSeleccion { get; set; }
        public object GridBusqueda { get; set; }
        /// <summary>The search screen (a tsUserControl with a parameterless constructor) opened by Buscar.</summary>
        public Type Tipo_ucControlBusqueda { get; set; }
        public ErroresValidacion ErroresValidacion { get; set; }
        /// <summary>The grid layouts as designed, before the user's saved ones were applied.</summary>
        public DiseñoRejillas DiseñoOriginal { get; set; }
        public Ayuda DelegadoAyuda { get; set; }
        public Diseño DelegadoDiseño { get; set; }
        public ErrorNoControlado DelegadoErrorNoControlado { get; set; }

        private EstadosAplicacion _Estado;
        /// <summary>The screen's state; a change raises EstadoCambiado and sets the toolbar and the fields.</summary>
        public EstadosAplicacion Estado
        {
            get { return _Estado; }
            set
            {
                var anterior = _Estado;
                // _Estado is stored before CambiarEstado and the event run, so code they call that
                // reads Estado sees the new value.
                _Estado = value;
                // CambiarEstado runs only when a container and permissions exist and the new state
                // is Nuevo or ModificandoRegistro, and it runs even if the state is unchanged. The
                // previous state maps to Nuevo only if it was Nuevo: after a first save, Nuevo to
                // ModificandoRegistro calls CambiarEstado(Nuevo, ModificandoRegistro, true).
                if (_ContenedorAplicacion != null && PermisosConcedidos != null && (value == EstadosAplicacion.Nuevo || value == EstadosAplicacion.ModificandoRegistro))
                    CambiarEstado(anterior == EstadosAplicacion.Nuevo ? EstadosCablin.Nuevo : EstadosCablin.ModificandoRegistro,
                                  value == EstadosAplicacion.Nuevo ? EstadosCablin.Nuevo : EstadosCablin.ModificandoRegistro, true);
                if (anterior != value) EstadoCambiado?.Invoke(anterior, value);
            }
        }

        protected tsUserControl()
        {
            // Keeps ObjetoActual on the selectable control that holds the focus.
            PreviewGotKeyboardFocus += (s, e) =>
            {
                // Starts at the newly focused element and climbs toward the root until it meets an
                // element registered in ObjetosSeleccionables; if none matches, ObjetoActual keeps
                // its old value.
                var d = e.NewFocus as DependencyObject;
                while (d != null)
                {
                    var os = ObjetosSeleccionables.FirstOrDefault(o => ReferenceEquals(o.Objeto, d));
                    if (os != null) { ObjetoActual = os.Objeto; return; }
                    // Visual and Visual3D nodes climb through the visual tree, falling back to the
                    // logical parent where there is no visual one; other elements have only a
                    // logical parent.
                    d = (d is Visual || d is System.Windows.Media.Media3D.Visual3D) ? VisualTreeHelper.GetParent(d) ?? LogicalTreeHelper.GetParent(d) : LogicalTreeHelper.GetParent(d);
                }
            };
        }

        /// <summary>
        /// Walks the logical tree under Padre and numbers, in order, the tsLayoutItem fields and the
        /// tsGridControl grids (NumeroObjeto); both become Enter-navigation targets. Grids also go
        /// to Lineas and double clicking a row raises Enlazar.
        /// </summary>
        internal void ObtieneControlesTS(DependencyObject Padre, List<tsLayoutItem> Controles, List<DependencyObject> Contenedores, List<tsGridControl> Rejillas, ref int NumeroObjeto, bool Recursivo)
        {
            if (Padre == null) return;
            // The children are copied to a list before the loop, so the walk does not iterate the
            // live child collection.
            foreach (var hijo in LogicalTreeHelper.GetChildren(Padre).OfType<DependencyObject>().ToList())
            {
                if (hijo is tsLayoutItem li)
                {
                    // Pre-increment on a ref counter: starting from 0 the first item gets 1, and a
                    // later call continues the numbering where the previous one ended.
                    li.PropiedadesTS.NumeroObjeto = ++NumeroObjeto;
                    Controles.Add(li);
                    // A field with no Content is still numbered and listed but never becomes
                    // ObjetoActual; a Content that is not a Control gets int.MaxValue as TabIndex.
                    if (li.Content != null)
                        ObjetosSeleccionables.Add(new ObjetoSeleccionable { PropiedadesTS = li.PropiedadesTS, Objeto = li.Content, TabIndex = (li.Content as Control)?.TabIndex ?? int.MaxValue });
                    // A layout item's content and a grid's inner elements are not searched, so
                    // controls nested inside them are not collected.
                    continue;
                }
                if (hijo is tsGridControl g)
                {
                    g.PropiedadesTS.NumeroObjeto = ++NumeroObjeto;
                    Rejillas.Add(g);
                    ObjetosSeleccionables.Add(new ObjetoSeleccionable { PropiedadesTS = g.PropiedadesTS, Objeto = g, TabIndex = g.TabIndex });
                    // A handler is attached on every call, so walking the same tree twice
                    // subscribes twice and adds the grid to the lists twice; Defecto is always
                    // true here.
                    g.MouseDoubleClick += (s, e) => Enlazar?.Invoke(Celda(g), true);
                    continue;
                }
                // Containers are recorded but, unlike fields and grids, still descended into when
                // Recursivo is true.
                if (hijo is Panel || hijo is ContentControl || hijo is ItemsControl) Contenedores.Add(hijo);
                if (Recursivo) ObtieneControlesTS(hijo, Controles, Contenedores, Rejillas, ref NumeroObjeto, Recursivo);
            }
        }

        /// <summary>The focused cell of a grid (its first column when none is focused), as Enlazar passes it.</summary>
        internal static EditGridCellData Celda(GridControl g)
        {
            // With no current column the first one is used, and with no columns Column is null;
            // Row is the grid's CurrentItem, null when there is no current row.
            return new EditGridCellData { Column = g.CurrentColumn ?? g.Columns.FirstOrDefault(), RowData = new RowData { Row = g.CurrentItem } };
        }

        #region IAnfitrion
        /// <summary>
        /// The layout commands cover exactly the grids ObtieneControlesTS put in Lineas, in that
        /// order, which fixes the "tsRejilla-N" numbers.
        /// </summary>
        IEnumerable<tsGridControl> IAnfitrion.Rejillas => Lineas;

        void IAnfitrion.Refrescar()
        {
            // With refreshing off, the request is only remembered in RefrescoSolicitado.
            if (HabilitarRefresco) RefrescaUC();
            else RefrescoSolicitado = true;
        }

        void IAnfitrion.Boton(string Nombre, object sender, ItemClickEventArgs e)
        {
            try
            {
                // Names with no case here, such as "Seleccionar", "Invertir" and
                // "ImprimirPlantilla", do nothing.
                switch (Nombre)
                {
                    case "Nuevo":
                        // A subscribed BotonNuevoPulsado replaces the default handling completely.
                        if (BotonNuevoPulsado != null) { BotonNuevoPulsado(); break; }
                        Estado = DCPrincipal(false, true);
                        EstableceDCSecundarios();
                        // Tag and title are read after DCPrincipal and EstableceDCSecundarios have
                        // run, so they reflect the new record, e.g. "Curso.Nuevo".
                        docpanel.Tag = idRegistroAplicacionActual;
                        EstableceTitulo();
                        break;
                    case "Guardar":
                        Guarda(sender, e, OpcionGuardar);
                        break;
                    case "GuardarYBuscar":
                        // Guarda returns true when nothing was saved, so the search starts only
                        // after a successful save.
                        if (!Guarda(sender, e, OpcionGuardarYBuscar)) LanzaGuardarYBuscarNuevoRegistro();
                        break;
                    case "Buscar":
                        LanzaBuscarNuevoRegistro(false);
                        break;
                    case "Actualizar":
                        RefrescaUC(true);
                        break;
                    case "Eliminar":
                        Elimina();
                        break;
                    case "Acciones":
                        // With nothing chosen in the action list the command is ignored; otherwise
                        // the chosen idAccion is converted to int.
                        if (_ContenedorAplicacion.beAcciones.EditValue != null)
                            EjecutarAccion?.Invoke(sender, e, Convert.ToInt32(_ContenedorAplicacion.beAcciones.EditValue));
                        break;
                    case "Exportar":
                        // List screens export GridSeleccion, other screens the first grid found;
                        // with no grid Exporta returns without a dialog.
                        Exporta(GridSeleccion ?? Lineas.FirstOrDefault());
                        break;
                    case "Ayuda":
                        DelegadoAyuda?.Invoke(this);
                        break;
                    case "GuardarDiseño":
                    case "EliminarDiseño":
                        // ObtieneDiseñoActual is passed uncalled, for ReglasDiseño to invoke; the
                        // lambda sends the screen's runtime type name as Aplicacion and an empty
                        // configuration. If it runs with DelegadoDiseño unset, the resulting
                        // exception ends in the catch below.
                        ReglasDiseño.Ejecuta(Nombre, _ContenedorAplicacion.ObtieneDiseñoActual, (o, d) =>
                        {
                            string c = ""; bool ws = true;
                            return DelegadoDiseño(Contexto, o, this.GetType().ToString(), ref c, ref ws, d);
                        });
                        break;
                }
            }
            catch (Exception ex)
            {
                // Every exception from any command reaches here; the delegate is optional, the
                // message box is always shown.
                DelegadoErrorNoControlado?.Invoke(this, ex);
                DXMessageBox.Show(ex.Message, "Error");
            }
        }
        #endregion

        /// <summary>Saves through the context: AntesGuardar, SaveChanges, then DespuesGuardar. True = not saved.</summary>
        private bool Guarda(object sender, ItemClickEventArgs e, int Opcion)
        {
            // Pending cell edits are committed first so values still in an editor are part of the
            // save.
            foreach (var g in Lineas) g.View?.CommitEditing();
            Hashtable errores;
            bool noGuardado = ProcesoEdicion.Guardar(ContextoOc, DataContext, NombreTablaBase,
                (ref bool c, ref Hashtable m) => AntesGuardar?.Invoke(sender, e, ref c, ref m, Opcion),
                () =>
                {
                    // Errors from earlier failed saves carry the "GUARDAR:" prefix, so this clears
                    // exactly those.
                    ErroresValidacion?.LimpiarErrores("GUARDAR:");
                    // Going through the Estado setter, this also runs CambiarEstado and
                    // EstadoCambiado before the tag and title change.
                    if (Estado == EstadosAplicacion.Nuevo) Estado = EstadosAplicacion.ModificandoRegistro;
                    // Refreshes the Tag, so a new record's tab goes from "Curso.Nuevo" to an id
                    // such as "Curso.12".
                    if (docpanel != null) docpanel.Tag = idRegistroAplicacionActual;
                    EstableceTitulo();
                    DespuesGuardar?.Invoke(sender, e, Opcion);
                }, out errores);
            // Errors are shown only when the save failed and reasons came back; a failure with an
            // empty table shows nothing.
            if (noGuardado && errores.Count > 0)
            {
                foreach (DictionaryEntry m in errores)
                    ErroresValidacion?.AgregaError(new ErrorValidacion("GUARDAR:" + m.Key, this, m.Value, null, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical), null);
                DXMessageBox.Show(Arbol.Mensajes(errores), "No se ha guardado");
            }
            return noGuardado;
        }

        /// <summary>Deletes the selected rows of GridSeleccion, or the screen's record (and closes its tab).</summary>
        private void Elimina()
        {
            if (DXMessageBox.Show("¿Desea eliminar " + DescripcionRegistro + "?", "Eliminar", MessageBoxButton.YesNo) != MessageBoxResult.Yes) return;
            // With GridSeleccion set, every selected row is deleted; otherwise the screen's own
            // DataContext is the single object.
            var objetos = GridSeleccion != null ? GridSeleccion.ElementosSeleccionados.Cast<object>().ToList() : new List<object> { DataContext };
            foreach (var o in objetos)
            {
                Hashtable errores;
                // Eliminar returns true on failure: the loop stops at the first failing object,
                // later ones are not attempted and neither the refresh nor the tab close happens.
                if (ProcesoEdicion.Eliminar(ContextoOc, o, null, null, out errores))
                {
                    DXMessageBox.Show(Arbol.Mensajes(errores), "No se ha eliminado");
                    return;
                }
            }
            // A list screen reloads to drop the deleted rows; a record screen closes its tab,
            // through ApCabLin.dm when it is set.
            if (GridSeleccion != null) RefrescaUC();
            else ApCabLin.dm?.DockController.RemovePanel(docpanel);
        }

        /// <summary>Exports a grid to an Excel file the user chooses.</summary>
        internal static void Exporta(GridControl Grid)
        {
            // Only TableView grids are exported; a null grid, another view or a cancelled dialog
            // leaves everything unchanged.
            var tv = Grid?.View as TableView;
            if (tv == null) return;
            var dlg = new Microsoft.Win32.SaveFileDialog { Filter = "Excel (*.xlsx)|*.xlsx", DefaultExt = ".xlsx" };
            if (dlg.ShowDialog() == true) tv.ExportToXlsx(dlg.FileName);
        }
    }
}
