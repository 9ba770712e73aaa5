/*
 * Hosts an application screen inside a shared container, opens it either as a tab in a DevExpress
 * document group or in a generic window, and maps keys to the container's toolbar and to focus
 * moves. AbreAplicacionEnPestaña and AbreVentanaGenerica both run ConfiguraAplicacion first. That
 * method builds the container, resolves the data context and permissions, collects the TS
 * controls, orders ObjetosSeleccionables by TabIndex, loads saved grid layouts and sets button
 * visibility. The Loaded and PreviewKeyDown handlers are attached inside it, so first focus and
 * Enter navigation depend on the lists it fills. Many controls are reached by case-insensitive
 * reflection instead of typed calls.
 */
using System;
using System.Data;
using System.Data.Entity.Core.Objects;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using DevExpress.Xpf.Core;
using DevExpress.Xpf.Docking;
using DevExpress.Xpf.Editors;
using DevExpress.Xpf.Grid;
using DevExpress.Xpf.Grid.LookUp;
using DevExpress.Xpf.LayoutControl;

using norbeno;

namespace zendaVex
{
    /// <summary>
/// Clase de la que heredan todas las aplicaciones
/// </summary>
    public abstract partial class tsUserControl : UserControl
    {
        #region métodos y funciones

        #region Construcción y destrucción

        /// <summary>
        /// Runs before the focused child sees the key. F1, F2, F3, F4, F5 and F7 each fire a
        /// toolbar action only when the main bar is shown and that button is both visible and
        /// enabled. The single &amp; evaluates all three checks every time. F6 has no case and goes
        /// to the default branch like any other key.
        /// </summary>
        private void uc_PreviewKeyDown(object sender, KeyEventArgs e)
    {
            switch (e.Key)
        {
                case Key.F1:
                    {
                        if (ContenedorAplicacion.BarraPrincipal.Visible & ContenedorAplicacion.btGuardarYBuscar.IsVisible & ContenedorAplicacion.btGuardarYBuscar.IsEnabled)
                            ContenedorAplicacion.btGuardarYBuscar_ItemClick(null, null);
                        break;
                    }

                case Key.F2:
                    {
                        if (ContenedorAplicacion.BarraPrincipal.Visible & ContenedorAplicacion.btGuardar.IsVisible & ContenedorAplicacion.btGuardar.IsEnabled)
                            ContenedorAplicacion.btGuardar_ItemClick(null, null);
                        break;
                    }

                case Key.F3:
                    {
                        if (ContenedorAplicacion.BarraPrincipal.Visible & ContenedorAplicacion.btBuscar.IsVisible & ContenedorAplicacion.btBuscar.IsEnabled)
                            ContenedorAplicacion.btBuscar_ItemClick(null, null);
                        break;
                    }

                case Key.F4:
                    {
                        if (ContenedorAplicacion.BarraPrincipal.Visible & ContenedorAplicacion.btNuevo.IsVisible & ContenedorAplicacion.btNuevo.IsEnabled)
                            ContenedorAplicacion.Nuevo(null, null);
                        break;
                    }

                case Key.F5:
                    {
                        if (ContenedorAplicacion.BarraPrincipal.Visible & ContenedorAplicacion.btActualizar.IsVisible & ContenedorAplicacion.btActualizar.IsEnabled)
                            ContenedorAplicacion.btActualizar_ItemClick(null, null);
                        break;
                    }

                case Key.F7:
                    {
                        if (ContenedorAplicacion.BarraPrincipal.Visible & ContenedorAplicacion.btImprimirPlantilla.IsVisible & ContenedorAplicacion.btImprimirPlantilla.IsEnabled)
                            ContenedorAplicacion.btImprimirPlantilla_ItemClick(null, null);
                        break;
                    }

                case Key.F8:
                    {
                        // F8 closes the screen the way it was opened. A tab built by
                        // AbreAplicacionEnPestaña has docpanel set and is removed through the dock
                        // controller. Otherwise the enclosing window, if there is one, is closed.
                        if (docpanel != null)
                            ApCabLin.dm.DockController.RemovePanel(docpanel);
                        else
                        {
                            var ventana = Window.GetWindow(this);
                            if (ventana != null)
                                ventana.Close();
                        }
                        break;
                    }

                default:
                    {
                        // When focus is inside a control whose type name contains ".richedit.",
                        // the break leaves the switch at once. Enter, Ctrl+Insert, Ctrl+A and
                        // Ctrl+B are then left to that editor. Any exception while reading the
                        // focused element is ignored and processing continues.
                        try
                        {
                            if (Keyboard.FocusedElement != null)
                            {
                                if (Keyboard.FocusedElement.GetType().ToString().ToLower().Contains(".richedit."))
                                {
                                    break;
                                }
                            }
                        }
                        catch (Exception)
                        {
                        }

                        // Enter moves focus only when no default button is set. With a default
                        // button, Enter falls into the else branch below, which reacts only to
                        // Control combinations, so nothing here handles it.
                        if (e.Key == Key.Return & !TieneBotonDefecto)
                        {
                            if (ObjetoActual != null)
                            {
                                // Enter on a non-grid control, or Ctrl+Enter on a grid, jumps to
                                // the next control. Plain Enter on a grid goes to the else branch
                                // and moves to the next cell instead.
                                if (ObjetoActual.GetType() != typeof(tsGridControl) | (Keyboard.Modifiers == ModifierKeys.Control))
                                {
                                    bool blCapturarEnter = true;
                                    int inIndice = default(int);
                                    if (ObjetoActual.GetType() == typeof(tsGridControl))
                                    {
                                        // A grid carries its own PropiedadesTS and keeps
                                        // blCapturarEnter true. Other editors are read through
                                        // their parent's PropiedadesTs property by reflection,
                                        // which also supplies CapturarEnter.
                                        inIndice = (ObjetoActual as tsGridControl).PropiedadesTS.NumeroObjeto;
                                    }
                                    else
                                    {
                                        var propiedades = (PropiedadesTS)ObtienePropiedadTardia(ObtienePropiedadTardia(ObjetoActual, "parent"), "PropiedadesTs");
                                        inIndice = propiedades.NumeroObjeto;
                                        blCapturarEnter = propiedades.CapturarEnter;
                                    }

                                    bool blPasarFoco;

                                    // Exact type comparisons are used, so a subclass of
                                    // ComboBoxEdit or LookUpEdit counts as a plain control and
                                    // always passes focus. While the popup is open, Enter is left
                                    // to the editor.
                                    if (ObjetoActual.GetType() == typeof(ComboBoxEdit))
                                    {
                                        blPasarFoco = !((ComboBoxEdit)ObjetoActual).IsPopupOpen;
                                    }
                                    else if (ObjetoActual.GetType() == typeof(LookUpEdit))
                                    {
                                        blPasarFoco = !((LookUpEdit)ObjetoActual).IsPopupOpen;
                                    }
                                    else
                                    {
                                        blPasarFoco = true;
                                    }

                                    if (blPasarFoco & blCapturarEnter)
                                    {
                                        // First selectable whose NumeroObjeto exceeds the current
                                        // index; when none exists, e.g. Enter on the
                                        // highest-numbered control, the search wraps to the
                                        // first entry.
                                        var siguienteSeleccionable = ObjetosSeleccionables.Where((os) => os.PropiedadesTS.NumeroObjeto > inIndice).FirstOrDefault();
                                        // With NumeroObjeto values 2, 4 and 6 at indexes 0 to 2
                                        // and a current index of 4, the match is index 2 and
                                        // inSiguiente starts at 1. The do-while then raises it to
                                        // 2. With a current index of 6 there is no match, so
                                        // inSiguiente starts at 2 and the loop wraps it to 0.
                                        int inSiguiente = siguienteSeleccionable != null ? ObjetosSeleccionables.IndexOf(siguienteSeleccionable) - 1 : ObjetosSeleccionables.Count - 1;
                                        // Starts one before the chosen entry so it is tried first,
                                        // wraps from the last index to 0, skipping entries without
                                        // UsualCorreccion. If no entry has UsualCorreccion the
                                        // loop never ends.
                                        do
                                        {
                                            if (inSiguiente == ObjetosSeleccionables.Count - 1)
                                                inSiguiente = 0;
                                            else
                                                inSiguiente++;
                                        }
                                        while (!(ObjetosSeleccionables[inSiguiente].PropiedadesTS.UsualCorreccion));

                                        object controlSiguiente = ObjetosSeleccionables[inSiguiente].Objeto;

                                        // Walks up the ancestors by reflection and selects each
                                        // visible, unselected DXTabItem on the way. This puts the
                                        // target on a shown tab page before it takes focus. The
                                        // loop stops when a Parent lookup returns null. The
                                        // different spellings resolve alike because the lookup
                                        // ignores case.
                                        var ctrlAux = ObtienePropiedadTardia(controlSiguiente, "parent");
                                        while (ctrlAux != null)
                                        {
                                            if (ctrlAux.GetType() == typeof(DXTabItem))
                                            {
                                                DXTabItem paginaPadre = (DXTabItem)ctrlAux;
                                                if (!paginaPadre.IsSelected & paginaPadre.Visibility == Visibility.Visible)
                                                    paginaPadre.IsSelected = true;
                                                ctrlAux = ObtienePropiedadTardia(ctrlAux, "Parent");
                                            }
                                            else
                                            {
                                                ctrlAux = ObtienePropiedadTardia(ctrlAux, "PARENT");
                                            }
                                        }

                                        e.Handled = blCapturarEnter;
                                        // Forzamos a que se capture el foco
                                        this.Dispatcher.BeginInvoke(new Action(() => InvocaMetodoTardio(controlSiguiente, "Focus")), System.Windows.Threading.DispatcherPriority.ContextIdle);
                                    }
                                }
                                else
                                {
                                    try
                                    {
                                        // Plain Enter in a grid moves to the next cell only when
                                        // the grid's CapturarEnter is set. An exception from the
                                        // view is swallowed, and e.Handled then stays unset if it
                                        // was thrown before that line.
                                        if (ObjetoActual.GetType() == typeof(tsGridControl))
                                        {
                                            var grid = (tsGridControl)ObjetoActual;
                                            if (grid.PropiedadesTS.CapturarEnter)
                                            {
                                                grid.View.MoveNextCell();
                                                e.Handled = true;
                                            }
                                        }
                                    }
                                    catch (Exception)
                                    {
                                    }
                                }
                            }
                        }
                        else
                        {
                            if (ObjetoActual != null)
                            {
                                if ((Keyboard.Modifiers == ModifierKeys.Control))
                                {
                                    // Ctrl+Insert or Ctrl+A on a grid first commits the pending
                                    // edit. It then moves focus to the new-item row and to the
                                    // first column. Modifiers must be exactly Control, so
                                    // Ctrl+Shift does nothing here. The event is not marked
                                    // handled.
                                    if ((e.Key == Key.Insert | e.Key == Key.A) && ObjetoActual.GetType() == typeof(tsGridControl))
                                    {
                                        var gridActual = (tsGridControl)ObjetoActual;

                                        gridActual.View.CommitEditing();
                                        gridActual.View.FocusedRowHandle = GridControl.NewItemRowHandle;
                                        gridActual.CurrentColumn = gridActual.Columns[0];
                                    }
                                }
                            }
                        }

                        // This test checks only the Control bit, so Ctrl+Shift+B also works.
                        // GridBusqueda takes precedence over GridSeleccion when both exist. Its
                        // View is read by reflection and must be a TableView with a search
                        // control.
                        if ((Keyboard.Modifiers & ModifierKeys.Control) != 0 & e.Key == Key.B)
                        {
                            if (GridSeleccion != null | GridBusqueda != null)
                            {
                                if (GridBusqueda != null)
                                {
                                    var Vista = ObtienePropiedadTardia(GridBusqueda, "View") as TableView;
                                    if (Vista != null)
                                    {
                                        if (Vista.SearchControl != null)
                                            Vista.SearchControl.Focus();
                                    }
                                }
                                else
                                {
                                    var Vista = GridSeleccion.View as TableView;
                                    if (Vista != null)
                                    {
                                        if (Vista.SearchControl != null)
                                            Vista.SearchControl.Focus();
                                    }
                                }
                            }
                        }

                        break;
                    }
            }
        }
        #endregion
        #endregion


        #region funciones
        /// <summary>
        /// Wraps _ContenedorAplicacion in a new dxwGenerica without any set-up. The window only
        /// gets a built container once ConfiguraAplicacion has run.
        /// </summary>
        public dxwGenerica ObtieneVentana()
        {
            var Ventana = new dxwGenerica();
            Ventana.Content = _ContenedorAplicacion;
            return Ventana;
        }

        /// <summary>
    /// Recibe un documentGroup y el idRegistro y activa la pestaña que coincida
    /// </summary>
        public static bool ActivaPestaña(DocumentGroup Dg, string idPestaña)
        {
            // ApCabLin.dm is static and shared: the first caller fills it from its group's layout
            // manager, and later calls reuse it even for other groups. Tabs are matched by Tag
            // with object.Equals, so a null id matches tabs whose Tag is null. The lazy Where
            // query is enumerated up to three times. The result is true exactly when a tab was
            // found and activated.
            if (ApCabLin.dm == null)
                ApCabLin.dm = LayoutItemsHelper.GetDockLayoutManager(Dg);
            //Comprobamos si ya está abierta la aplicación
            var pagina = Dg.Items.Where((p) => Equals(p.Tag, idPestaña));

            if (pagina.Count() > 0)
                ApCabLin.dm.Activate(pagina.ElementAtOrDefault(0));
            return pagina.Count() > 0;
        }

        /// <summary>
    /// Configura la aplicación y la abre en una pestaña del grupo de documentos, o activa la pestaña si ya estaba abierta
    /// </summary>
        public void AbreAplicacionEnPestaña(DocumentGroup DocumentGroup, bool Mayusculizar = true, Ayuda FuncionAyuda = null, Diseño FuncionDiseño = null, ErrorNoControlado FuncionErrorNoControlado = null, string OtrosParametros = "")
        {
            try
            {
                // Set-up runs first. A denied permission or any other failure in it lands in the
                // catch, is reported to DelegadoErrorNoControlado when one is given, is shown in a
                // message box, and adds no tab.
                ConfiguraAplicacion(Mayusculizar, FuncionAyuda, FuncionDiseño, FuncionErrorNoControlado, OtrosParametros);
                this.GrupoDocumentos = DocumentGroup;
                if (ApCabLin.dm == null)
                    ApCabLin.dm = LayoutItemsHelper.GetDockLayoutManager(DocumentGroup);
                //Comprobamos si ya está abierta la aplicación
                var AplicacionAbierta = GrupoDocumentos.Items.Where((p) => Equals(p.Tag, this.idRegistroAplicacionActual));

                if (AplicacionAbierta.Count() == 0)
                {
                    docpanel = new DevExpress.Xpf.Docking.DocumentPanel();
                    docpanel.Content = _ContenedorAplicacion;
                    docpanel.ClosingBehavior = ClosingBehavior.ImmediatelyRemove;
                    if (Configuracion.MostrarBotonCerrarEnPestaña)
                        GrupoDocumentos.ClosePageButtonShowMode = ClosePageButtonShowMode.InAllTabPageHeaders;
                    GrupoDocumentos.Items.Add(docpanel);
                    ApCabLin.dm.Activate(docpanel); /*El primer elemento que hay que activar es el último añadido. 
    Es decir docpanel*/
                    this.EstableceTitulo();
                    docpanel.Tag = idRegistroAplicacionActual;
                }
                else
                {
                    ApCabLin.dm.Activate(AplicacionAbierta.ElementAtOrDefault(0));
                }
            }
            catch (Exception ex)
            {
                if (DelegadoErrorNoControlado != null)
                    DelegadoErrorNoControlado(this, ex);
                DXMessageBox.Show(ex.Message, "Error");
            }
        }

        /// <summary>
        /// Builds the screen in order: splash, container, delegates, data context, permissions,
        /// control discovery, validation, states, grid defaults, tab order, handlers, saved layouts
        /// and button visibility. Later steps read what earlier ones filled; for example, the
        /// layouts need Lineas from ObtieneControlesTS. Any exception closes the splash and is
        /// rethrown as a plain Exception with the same message, with the original kept as
        /// InnerException.
        /// </summary>
        private void ConfiguraAplicacion(bool Mayusculizar = true, Ayuda FuncionAyuda = null, Diseño FuncionDiseño = null, ErrorNoControlado FuncionErrorNoControlado = null, string OtrosParametros = "")
        {
            try
            {
                if (!DXSplashScreen.IsActive)
                    DXSplashScreen.Show<SplashScreenJalberen>();

                DXSplashScreen.SetState("Cargando ...");

                this.OtrosParametros = OtrosParametros;
                _ContenedorAplicacion = new f(this);
                DelegadoAyuda = FuncionAyuda;
                if (DelegadoAyuda == null)
                    ContenedorAplicacion.btAyuda.IsVisible = false;
                DelegadoDiseño = FuncionDiseño;
                DelegadoErrorNoControlado = FuncionErrorNoControlado;
                Contexto = ObtieneBD();

                // Only a context whose direct base type is ObjectContext is cast. Anything else,
                // including a class two levels below ObjectContext, goes through
                // RellenaContextoOCDesdeDBcontext.
                if (Contexto.GetType().BaseType == typeof(ObjectContext))
                    ContextoOc = (ObjectContext)Contexto;
                else
                {
                    RellenaContextoOCDesdeDBcontext();
                }

                // Automatico hooks SavingChanges only in that same direct ObjectContext case.
                // Manual and any other value subscribe nothing.
                switch (Configuracion.ModoEventosContextoSavingChanges)
                {
                    case ModosEventosContexto.Automatico:
                        {
                            if (Contexto.GetType().BaseType == typeof(ObjectContext))
                                ((ObjectContext)Contexto).SavingChanges += Contexto_SavingChanges;
                            break;
                        }

                    case ModosEventosContexto.Manual:
                        {
                            break;
                        }

                    default:
                        {
                            break;
                        }
                }

                PermisosConcedidos = ObtienePermisos();
                // Without Consultar, the TSException skips all remaining set-up, and the final
                // catch rewraps it.
                if (PermisosConcedidos.Consultar == false)
                    throw new TSException("Permiso de acceso a " + DescripcionRegistro + " Denegado", "PERMISO_DENEGADO");
                DependencyObject objContainer = (DependencyObject)this.Content;

                int inNumeroObjeto = 0;
                // Fills ControlesTS, ObjetosContenedores and Lineas from the content tree, with
                // the object counter starting at 0 and passed by reference. The grid defaults and
                // the layout loading below iterate Lineas.
                ObtieneControlesTS(objContainer, ControlesTS, ObjetosContenedores, Lineas, ref inNumeroObjeto, true);

                _ContenedorAplicacion.contenido.Children.Add(this);

                //Activa los Validators ErrorProvider
                ErroresValidacion = new ErroresValidacion(_ContenedorAplicacion.lpMensajes);
                Estado = DCPrincipal();
                EstableceDCSecundarios();

                //Estamos en disposición de Construir y poner Valores operativos en todas las Lineas
                foreach (tsGridControl grid in Lineas)
                    tsGridControl.EstableceFilterPopupModePredeterminados(grid);

                // Sorting by TabIndex sets the order that Enter navigation walks and the first
                // entry that EstableceFocoPrimerControl focuses. OrderBy is stable, so equal
                // TabIndex values keep their discovery order.
                ObjetosSeleccionables = ObjetosSeleccionables.OrderBy(os => os.TabIndex).ToList();

                //Establecemos la Conexión para las aplicaciones
                this.Loaded += uc_Loaded;
                this.PreviewKeyDown += uc_PreviewKeyDown;

                // Saved layouts load only when a design delegate exists and there is at least one
                // grid; otherwise the design menu is hidden.
                if (DelegadoDiseño != null && Lineas.Count > 0)
                {
                    try
                    {
                        byte[] Diseño = null;

                        //Comprobar si hay Diseño en el usuario, y si no es así pasar el diseño predefinido.
                        DiseñoOriginal = _ContenedorAplicacion.ObtieneDiseñoActual();

                        string sConfiguracion = "";
                        bool bCargarDesdeWebService = true;
                        // The delegate is asked for the stored design, keyed by this screen's full
                        // type name. The bytes are read as UTF-16 text and deserialised into
                        // DiseñoRejillas. A null result leaves the grids unchanged.
                        Diseño = DelegadoDiseño(Contexto, OperacionDiseñoEnum.Obtener, this.GetType().ToString(), ref sConfiguracion, ref bCargarDesdeWebService, null);

                        if (Diseño != null)
                        {
                            var Diseños = (DiseñoRejillas)norbeno.Utilidades.deserializar(System.Text.Encoding.Unicode.GetString(Diseño), typeof(DiseñoRejillas));

                            int Contador = 0;
                            foreach (tsGridControl Grid in Lineas)
                            {
                                Contador += 1;
                                // An unnamed grid is named from its 1-based position in Lineas;
                                // for example, the third grid becomes "tsRejilla-3". Saved entries
                                // are matched by that name, so matching depends on the discovery
                                // order staying the same. If two entries share a name, the first
                                // wins.
                                if (Grid.Name == "")
                                    Grid.Name = "tsRejilla-" + Contador;
                                // A bad layout for one grid is reported and the loop moves on to
                                // the next grid. A failure outside the loop, such as in
                                // deserialisation, is reported by the outer catch and set-up
                                // carries on.
                                try
                                {
                                    //Si existe Diseño para este Grid lo cargamos
                                    if (Diseños.Rejillas.Any((Disegrid) => Disegrid.Rejilla == Grid.Name))
                                    {
                                        DiseñoRejilla DisenoAux = Diseños.Rejillas.Where((Disegrid) => Disegrid.Rejilla == Grid.Name).First();

                                        Grid.RestoreLayoutFromStream(new MemoryStream(DisenoAux.Diseño));
                                    }
                                }
                                catch (Exception ex)
                                {
                                    if (DelegadoErrorNoControlado != null)
                                        DelegadoErrorNoControlado(this, ex);
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        if (DelegadoErrorNoControlado != null)
                            DelegadoErrorNoControlado(this, ex);
                    }
                }
                else
                {
                    ContenedorAplicacion.MenuDiseño.IsVisible = false;
                }

                // Screens in the AplicacionSinIndice or SinDatos state cannot save. They lose
                // Eliminar unless a selection grid exists, and refresh is turned off.
                if (Estado == EstadosAplicacion.AplicacionSinIndice | Estado == EstadosAplicacion.SinDatos)
                {
                    ContenedorAplicacion.btGuardar.IsVisible = false;
                    ContenedorAplicacion.btGuardarYBuscar.IsVisible = false;

                    if (GridSeleccion == null)
                        _ContenedorAplicacion.btEliminar.IsVisible = false;

                    HabilitarRefresco = false;
                }
                else
                {
                    HabilitarRefresco = true;
                }

                Cargado();

                // These checks come after Cargado, so within set-up they settle the select, search
                // and export buttons last. Without a search control type, both search buttons are
                // hidden even if the state allowed saving.
                if (GridSeleccion == null)
                    ContenedorAplicacion.btSeleccionar.IsVisible = false;

                if (Tipo_ucControlBusqueda == null)
                {
                    ContenedorAplicacion.btGuardarYBuscar.IsVisible = false;
                    ContenedorAplicacion.btBuscar.IsVisible = false;
                }

                if (!PermisosConcedidos.Exportar)
                    ContenedorAplicacion.btExportar.IsEnabled = false;

                if (DXSplashScreen.IsActive)
                    DXSplashScreen.Close();
            }
            catch (Exception ex)
            {
                if (DXSplashScreen.IsActive)
                    DXSplashScreen.Close();

                throw new Exception(ex.Message, ex);
            }
        }

        /// <summary>
        /// Does the same set-up as for a tab, but returns a new dxwGenerica in normal state without
        /// showing it. Exceptions from ConfiguraAplicacion are not caught here and reach the
        /// caller. docpanel stays unset, so F8 closes the window.
        /// </summary>
        public dxwGenerica AbreVentanaGenerica(bool Mayusculizar = true, Ayuda FuncionAyuda = null, Diseño FuncionDiseño = null, ErrorNoControlado FuncionErrorNoControlado = null, string OtrosParametros = "")
        {
            ConfiguraAplicacion(Mayusculizar, FuncionAyuda, FuncionDiseño, FuncionErrorNoControlado, OtrosParametros);

            var Ventana = new dxwGenerica();
            Ventana.WindowState = WindowState.Normal;
            Ventana.Content = _ContenedorAplicacion;

            this.EstableceTitulo();

            return Ventana;
        }

        /// <summary>
        /// Reads a public instance property by name, ignoring case, so "parent", "Parent" and
        /// "PARENT" resolve alike. A missing property makes InvokeMember throw, and a null object
        /// throws on GetType.
        /// </summary>
        private static object ObtienePropiedadTardia(object Objeto, string Propiedad)
        {
            return Objeto.GetType().InvokeMember(Propiedad, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase | BindingFlags.GetProperty, null, Objeto, null);
        }

        private static void InvocaMetodoTardio(object Objeto, string Metodo)
        {
            Objeto.GetType().InvokeMember(Metodo, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase | BindingFlags.InvokeMethod, null, Objeto, null);
        }

        #endregion

        #region eventos de la aplicación
        /// <summary>
        /// Runs on every Loaded event, which WPF can raise again if the control re-enters the tree,
        /// so the first control regains focus each time.
        /// </summary>
        private void uc_Loaded(object sender, RoutedEventArgs e)
        {
            EstableceFocoPrimerControl();
            ValidarControles = true; /*no realizamos validaciones desde que se inicia la aplicación hasta que esté lista para que valide*/
        }
        #endregion

        #region Funciones y Procedimientos
        /// <summary>
        /// Focuses the first entry of ObjetosSeleccionables after the TabIndex sort, and does
        /// nothing when the list is empty. For a grid, only its search box can take focus, and only
        /// when it exists and is visible; otherwise nothing is focused. Other controls get Focus
        /// through a case-insensitive reflection call.
        /// </summary>
        internal void EstableceFocoPrimerControl()
        {
            if (ObjetosSeleccionables.Count > 0)
            {
                var objCtrlAux = ObjetosSeleccionables[0].Objeto;

                if (objCtrlAux.GetType() == typeof(tsGridControl))
                {
                    // Reads View with BindingFlags.Default plus GetProperty, unlike the helpers
                    // above. A View that is not a TableView gives null, and nothing is focused.
                    var Vista = objCtrlAux.GetType().InvokeMember("View", BindingFlags.Default | BindingFlags.GetProperty, null, objCtrlAux, null) as TableView;
                    if (Vista != null)
                    {
                        if (Vista.SearchControl != null && Vista.SearchControl.Visibility == Visibility.Visible)
                            Vista.SearchControl.Focus();
                    }
                }
                else
                {
                    objCtrlAux.GetType().InvokeMember("focus", BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase | BindingFlags.InvokeMethod, null, objCtrlAux, null);
                }
            }
        }
        #endregion
    }
}
