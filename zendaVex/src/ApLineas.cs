/*
 * Hosts a list screen in a document tab and handles its toolbar. AbrirUcL builds the host and
 * reuses any tab that has the same id; otherwise Abre links the screen to the host, takes its
 * context and permissions, builds the container, adds the screen, loads the rows, adds the tab,
 * restores saved grid layouts and raises Cargado. Toolbar buttons arrive by name through
 * IAnfitrion.Boton, and other tabs ask for a reload through Refrescar. Failures while opening or
 * handling a button go to the optional error delegate and are shown in a message box. Ticks of the
 * selection column are kept by each row's key, not by its position in the grid.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Entity.Core.Objects;
using System.Linq;
using System.Windows;
using DevExpress.Xpf.Bars;
using DevExpress.Xpf.Core;
using DevExpress.Xpf.Docking;
using DevExpress.Xpf.Grid;
using Microsoft.VisualBasic.CompilerServices;
using norbeno.Datos;

namespace zendaVex
{
    /// <summary>
    /// Host of a list screen (IApLineas): opens it in a tab, loads its rows, opens a row (Enlazar)
    /// or a new record (the screen's Nuevo), deletes the selected rows and keeps the ticks of the
    /// "Seleccionar" column.
    /// </summary>
    public class ApLineas : IAnfitrion
    {
        /// <summary>
        /// Gets the host and the exception. It is called from the catch blocks of AbrirUcL and
        /// Boton and for each grid layout that fails to load.
        /// </summary>
        public delegate void ErrorNoControlado(ApLineas Aplicacion, Exception ex);
        public delegate void CargadoEventHandler();
        /// <summary>
        /// idAccion is the value of the beAcciones list converted to an int; the event is not
        /// raised while the list is empty.
        /// </summary>
        public delegate void EjecutarAccionEventHandler(object sender, ItemClickEventArgs e, int idAccion);
        public delegate void ImprimirPlantillaEventHandler(object sender, ItemClickEventArgs e, int idPlantilla);
        /// <summary>
        /// The double-click handler always passes Defecto as true.
        /// </summary>
        public delegate void EnlazarEventHandler(EditGridCellData Celda, bool Defecto);

        /// <summary>The container is built and the rows loaded (screens fill the actions list here).</summary>
        public event CargadoEventHandler Cargado;
        public event EjecutarAccionEventHandler EjecutarAccion;
        public event ImprimirPlantillaEventHandler ImprimirPlantilla;
        /// <summary>A row was opened (double click, when EditarEnDobleClick).</summary>
        public event EnlazarEventHandler Enlazar;

        public IApLineas uc { get; }
        public DatosConfiguracionCliente dcfg { get; set; }
        public DatosConexionCliente dcn { get; set; }
        public DatosSesionCliente dsc { get; set; }
        public string OtrosParametros { get; set; }
        public DocumentGroup GrupoDocumentos { get; set; }
        public DocumentPanel DocPanel { get; set; }
        public f ContenedorL { get; private set; }
        public ObjectContext Contexto { get; set; }
        public Permisos PermisosConcedidos { get; set; }
        /// <summary>Do not reload when another tab saves.</summary>
        public bool DeshabilitarRefresco { get; set; }
        public bool EditarEnDobleClick { get; set; }
        /// <summary>Ticks of the "Seleccionar" column, by the rows' key (ObtieneCampoIndice).</summary>
        public SelectionHelper<int> ElementosSeleccionados { get; } = new SelectionHelper<int>();
        /// <summary>
        /// Optional: every call uses ?. so a null delegate just skips reporting.
        /// </summary>
        private ErrorNoControlado DelegadoErrorNoControlado;
        private ApCabLin.Ayuda DelegadoAyuda;
        /// <summary>
        /// Set only when Abre gets both a layout function and a grid.
        /// </summary>
        private ApCabLin.Diseño DelegadoDiseño;
        private tsGridControl rejilla;
        private GridColumn columnaSeleccion;

        private ApLineas(IApLineas uc) { this.uc = uc; }

        /// <summary>Opens the list screen in a tab of DocumentGroup, or activates the tab already open for it.</summary>
        public static void AbrirUcL(IApLineas uc, DocumentGroup DocumentGroup, DatosConfiguracionCliente dcfg, DatosConexionCliente dcn, DatosSesionCliente dsc, string OtrosParametros, bool EditarEnDobleClick = true, ApCabLin.Ayuda FuncionAyuda = null, ApCabLin.Diseño FuncionDiseño = null, ErrorNoControlado FuncionErrorNoControlado = null)
        {
            // The host is built before the try so the catch block can hand it to the error
            // delegate. A null OtrosParametros becomes "" so the tab id stays the same.
            var ap = new ApLineas(uc)
            {
                dcfg = dcfg, dcn = dcn, dsc = dsc, OtrosParametros = OtrosParametros ?? "", GrupoDocumentos = DocumentGroup,
                EditarEnDobleClick = EditarEnDobleClick, DelegadoAyuda = FuncionAyuda, DelegadoErrorNoControlado = FuncionErrorNoControlado
            };
            try
            {
                // A screen of type A.B with parameters "x" gives "L:A.B:x". The same screen with
                // other parameters gets its own tab.
                string id = "L:" + uc.GetType().FullName + ":" + ap.OtrosParametros;
                // If this reports that a tab with the id was activated, nothing new is built.
                if (tsUserControl.ActivaPestaña(DocumentGroup, id)) return;
                ap.Abre(id, FuncionDiseño);
            }
            catch (Exception ex)
            {
                // A splash screen that is still active is closed before the error message is
                // shown.
                if (DXSplashScreen.IsActive) DXSplashScreen.Close();
                FuncionErrorNoControlado?.Invoke(ap, ex);
                DXMessageBox.Show(ex.Message, "Error");
            }
        }

        private void Abre(string id, ApCabLin.Diseño FuncionDiseño)
        {
            // The screen receives its host before its context and permissions are requested.
            uc.EstableceApLin(this);
            Contexto = uc.ObtieneContexto(dcn);
            PermisosConcedidos = uc.ObtienePermisos();
            // Access is checked before any UI is built. An exception here reaches AbrirUcL's
            // catch, and no tab is added.
            ReglasBarra.CompruebaAcceso(PermisosConcedidos, uc.Titulo);

            ContenedorL = new f(this);
            // The save, search and layout items do not apply to a list. The layout menu is shown
            // again below only when layouts can be loaded.
            foreach (var b in new BarItem[] { ContenedorL.btGuardar, ContenedorL.btGuardarYBuscar, ContenedorL.btBuscar, ContenedorL.MenuDiseño })
                b.IsVisible = false;
            if (DelegadoAyuda == null) ContenedorL.btAyuda.IsVisible = false;
            ContenedorL.Aplica(ReglasBarra.ParaLineas(PermisosConcedidos));
            ContenedorL.siEstado.IsVisible = false;
            // The screen must be a FrameworkElement.
            var control = (FrameworkElement)uc;
            ContenedorL.contenido.Children.Add(control);

            rejilla = uc.ObtieneRejilla();
            if (rejilla != null)
                rejilla.MouseDoubleClick += (s, e) => { if (EditarEnDobleClick) Enlazar?.Invoke(tsUserControl.Celda(rejilla), true); };
            // Rows are loaded before the panel is added to the group.
            CargaDatos();

            DocPanel = new DocumentPanel { Content = ContenedorL, Caption = uc.Titulo, ClosingBehavior = ClosingBehavior.ImmediatelyRemove };
            if (Configuracion.MostrarBotonCerrarEnPestaña) GrupoDocumentos.ClosePageButtonShowMode = ClosePageButtonShowMode.InAllTabPageHeaders;
            GrupoDocumentos.Items.Add(DocPanel);
            // The shared layout manager is taken from the first document group that is used, and
            // kept after that.
            if (ApCabLin.dm == null) ApCabLin.dm = LayoutItemsHelper.GetDockLayoutManager(GrupoDocumentos);
            ApCabLin.dm?.Activate(DocPanel);
            // RefrescaAplicaciones matches and excludes tabs by this tag.
            DocPanel.Tag = id;

            if (FuncionDiseño != null && rejilla != null)
            {
                DelegadoDiseño = FuncionDiseño;
                ContenedorL.MenuDiseño.IsVisible = true;
                try
                {
                    string conf = ""; bool ws = true;
                    // conf and ws only satisfy the ref parameters. The bytes returned for Obtener
                    // are restored onto the grid. A failure in a single grid goes to the delegate
                    // inside CargaDiseños, and a failure of the whole call is caught below.
                    Arbol.CargaDiseños(FuncionDiseño(Contexto, OperacionDiseñoEnum.Obtener, uc.GetType().ToString(), ref conf, ref ws, null), new[] { rejilla }, ex => DelegadoErrorNoControlado?.Invoke(this, ex));
                }
                catch (Exception ex) { DelegadoErrorNoControlado?.Invoke(this, ex); }
            }
            // Raised after the layouts are restored and before the lists are shown or hidden by
            // permissions.
            Cargado?.Invoke();
            ContenedorL.EstableceVisibilidadListas(PermisosConcedidos);
        }

        /// <summary>Asks the screen to load its rows.</summary>
        private void CargaDatos()
        {
            var control = (FrameworkElement)uc;
            object dc = control.DataContext;
            // The DataContext goes in by ref. The screen may replace it to supply its rows.
            uc.EstableceDataContext(ref dc);
            // It is assigned back only when the screen returned a different non-null object. Null
            // keeps the current DataContext.
            if (dc != null && !ReferenceEquals(dc, control.DataContext)) control.DataContext = dc;
        }

        private int Clave(object Fila)
        {
            // A null key gives 0, so every row without a key shares the tick of key 0.
            // Convert.ToInt32 throws on a value that is not numeric.
            var v = ProcesoEdicion.ValorPropiedad(Fila, uc.ObtieneCampoIndice());
            return v == null ? 0 : Convert.ToInt32(v);
        }

        /// <summary>Shows or hides the "Seleccionar" check column, whose ticks live in ElementosSeleccionados.</summary>
        private void Seleccionar()
        {
            if (rejilla == null) return;
            if (columnaSeleccion == null)
            {
                // Built on the first call only. Later calls just switch its visibility.
                columnaSeleccion = new GridColumn { FieldName = "tsSeleccionar", Header = "Seleccionar", UnboundType = UnboundColumnType.Boolean };
                rejilla.Columns.Insert(0, columnaSeleccion);
                rejilla.CustomUnboundColumnData += (s, e) =>
                {
                    if (e.Column != columnaSeleccion) return;
                    // The grid gives a list index, which is turned into a handle to fetch the row
                    // and its key.
                    int clave = Clave(rejilla.GetRow(rejilla.GetRowHandleByListIndex(e.ListSourceRowIndex)));
                    if (e.IsGetData) e.Value = ElementosSeleccionados.GetIsSelected(clave);
                    else if (e.IsSetData) ElementosSeleccionados.SetIsSelected(rejilla.GetRowHandleByListIndex(e.ListSourceRowIndex), clave, Conversions.ToBoolean(e.Value));
                };
            }
            // IsChecked is nullable, so an undetermined state hides the column.
            columnaSeleccion.Visible = ContenedorL.btSeleccionar.IsChecked == true;
            ContenedorL.btInvertir.IsVisible = columnaSeleccion.Visible;
        }

        /// <summary>Inverts the tick of every row of the grid.</summary>
        private void Invertir()
        {
            // If there is no grid or its source is not enumerable, nothing happens.
            if (rejilla?.ItemsSource is IEnumerable filas)
            {
                foreach (var fila in filas)
                {
                    int clave = Clave(fila);
                    // Handle -1 because the row is reached from the source, not from a grid row.
                    // RefreshData afterwards redraws the ticks.
                    ElementosSeleccionados.SetIsSelected(-1, clave, !ElementosSeleccionados.GetIsSelected(clave));
                }
                rejilla.RefreshData();
            }
        }

        /// <summary>Deletes the selected rows through the screen's context and reloads.</summary>
        private void Elimina()
        {
            // With no grid the list is empty, and the method returns before asking anything.
            var filas = rejilla?.ElementosSeleccionados.Cast<object>().ToList() ?? new List<object>();
            if (filas.Count == 0) return;
            if (DXMessageBox.Show("¿Desea eliminar " + filas.Count + " registro(s)?", uc.Titulo, MessageBoxButton.YesNo) != MessageBoxResult.Yes) return;
            foreach (var fila in filas)
            {
                Hashtable errores;
                // When Eliminar returns true, its errors are shown and the remaining rows are not
                // attempted. Rows handled before that point stay as they are.
                if (ProcesoEdicion.Eliminar(Contexto, fila, null, null, out errores))
                {
                    DXMessageBox.Show(Arbol.Mensajes(errores), "No se ha eliminado");
                    break;
                }
            }
            // The rows are reloaded even after a stop, so the grid shows what is left.
            CargaDatos();
        }

        #region IAnfitrion
        /// <summary>
        /// An empty array when the screen has no grid.
        /// </summary>
        IEnumerable<tsGridControl> IAnfitrion.Rejillas => rejilla == null ? new tsGridControl[0] : new[] { rejilla };

        void IAnfitrion.Refrescar()
        {
            // Called by RefrescaAplicaciones after another tab saves.
            if (!DeshabilitarRefresco) CargaDatos();
        }

        void IAnfitrion.Boton(string Nombre, object sender, ItemClickEventArgs e)
        {
            try
            {
                // A name that is not listed does nothing.
                switch (Nombre)
                {
                    case "Nuevo": uc.Nuevo(); break;
                    case "Actualizar": CargaDatos(); break;
                    case "Eliminar": Elimina(); break;
                    case "Seleccionar": Seleccionar(); break;
                    case "Invertir": Invertir(); break;
                    case "Exportar": tsUserControl.Exporta(rejilla); break;
                    case "Ayuda": DelegadoAyuda?.Invoke(this); break;
                    case "GuardarDiseño":
                    case "EliminarDiseño":
                        // The design callback fills the same unused ref locals as in Abre and
                        // passes the operation and the layout data through.
                        ReglasDiseño.Ejecuta(Nombre, ContenedorL.ObtieneDiseñoActual, (o, d) =>
                        {
                            string c = ""; bool ws = true;
                            return DelegadoDiseño(Contexto, o, uc.GetType().ToString(), ref c, ref ws, d);
                        });
                        break;
                    case "Acciones":
                        if (ContenedorL.beAcciones.EditValue != null)
                            EjecutarAccion?.Invoke(sender, e, Conversions.ToInteger(ContenedorL.beAcciones.EditValue));
                        break;
                    case "ImprimirPlantilla":
                        if (ContenedorL.bePlantilla.EditValue != null)
                            ImprimirPlantilla?.Invoke(sender, e, Conversions.ToInteger(ContenedorL.bePlantilla.EditValue));
                        break;
                }
            }
            catch (Exception ex)
            {
                DelegadoErrorNoControlado?.Invoke(this, ex);
                DXMessageBox.Show(ex.Message, "Error");
            }
        }
        #endregion
    }
}
