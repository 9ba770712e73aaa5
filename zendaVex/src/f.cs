/*
 * Builds the frame every screen sits in: a DevExpress BarManager with one bar of command items,
 * above a DockPanel that holds the screen grid and a hidden error list. Each button carries a
 * fixed command name and forwards its click, with sender and event arguments, to the IAnfitrion
 * passed at construction, so the host decides what each command does. The host in turn calls back
 * into the frame to read its grids' layouts, to show or hide the action and template lists and to
 * apply a toolbar state.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using DevExpress.Xpf.Bars;
using DevExpress.Xpf.Editors.Settings;

namespace zendaVex
{
    /// <summary>What a container asks of the screen host it serves (tsUserControl, ApCabLin, ApLineas).</summary>
    internal interface IAnfitrion
    {
        /// <summary>A toolbar button: "Nuevo", "Guardar", "GuardarYBuscar", "Buscar", "Actualizar",
        /// "Eliminar", "ImprimirPlantilla", "Exportar", "Ayuda", "Acciones", "Seleccionar", "Invertir";
        /// or an item of the Diseño menu: "GuardarDiseño", "EliminarDiseño" (ReglasDiseño).</summary>
        void Boton(string Nombre, object sender, ItemClickEventArgs e);
        /// <summary>Reload after another tab saved.</summary>
        void Refrescar();
        /// <summary>The screen's grids (for the layouts).</summary>
        IEnumerable<tsGridControl> Rejillas { get; }
    }

    /// <summary>
    /// The container of a screen: a toolbar (BarraBotones, bar 0 = BarraPrincipal, with links named
    /// "il" + the button name, e.g. "ilNuevo", "ilEstado"), the screen (contenido) and the error list
    /// (lpMensajes). The same container serves tsUserControl (ContenedorAplicacion), ApCabLin
    /// (ContenedorCL) and ApLineas (ContenedorL).
    /// </summary>
    public class f : UserControl
    {
        /// <summary>
        /// Set once in the constructor before any item is created, because every click handler
        /// calls through it.
        /// </summary>
        internal readonly IAnfitrion Anfitrion;

        public BarManager BarraBotones;
        public Bar BarraPrincipal;
        public BarButtonItem btNuevo, btGuardar, btGuardarYBuscar, btBuscar, btActualizar, btEliminar,
            btImprimirPlantilla, btExportar, btAyuda, btAcciones, btInvertir;
        public BarCheckItem btSeleccionar;
        public BarEditItem beAcciones, bePlantilla;
        public ComboBoxEditSettings cbAcciones, cbPlantillaAImprimir;
        public BarStaticItem siEstado;
        public BarSubItem MenuDiseño;
        public BarButtonItem btGuardarDiseño, btEliminarDiseño;
        public Grid contenido;
        public ListBox lpMensajes;

        public f(tsUserControl Aplicacion) : this((IAnfitrion)Aplicacion) { }

        internal f(IAnfitrion Anfitrion)
        {
            // The order of the Boton and Agrega calls below is the order in which links are added
            // to BarraPrincipal; the two design items go to the Diseño sub-menu instead.
            this.Anfitrion = Anfitrion;
            BarraBotones = new BarManager();
            BarraPrincipal = new Bar { Caption = "Principal" };
            BarraBotones.Bars.Add(BarraPrincipal);

            btNuevo = Boton("btNuevo", "Nuevo (F4)", "Nuevo");
            btGuardar = Boton("btGuardar", "Guardar (F2)", "Guardar");
            btGuardarYBuscar = Boton("btGuardarYBuscar", "Guardar y buscar (F1)", "GuardarYBuscar");
            btBuscar = Boton("btBuscar", "Buscar (F3)", "Buscar");
            btActualizar = Boton("btActualizar", "Actualizar (F5)", "Actualizar");
            btEliminar = Boton("btEliminar", "Eliminar", "Eliminar");
            btExportar = Boton("btExportar", "Exportar", "Exportar");
            btSeleccionar = new BarCheckItem { Name = "btSeleccionar", Content = "Seleccionar" };
            // IsChecked may also be set by the screens, so its changes (not the clicks) are followed.
            System.ComponentModel.DependencyPropertyDescriptor.FromProperty(BarCheckItem.IsCheckedProperty, typeof(BarCheckItem))
                .AddValueChanged(btSeleccionar, (s, e) => Anfitrion.Boton("Seleccionar", s, null));
            Agrega(btSeleccionar);
            btInvertir = Boton("btInvertir", "Invertir selección", "Invertir");
            // Starts hidden; nothing in this class shows it again.
            btInvertir.IsVisible = false;

            // ValueMember makes beAcciones.EditValue the chosen idAccion, which tsUserControl
            // converts to an int for EjecutarAccion.
            cbAcciones = new ComboBoxEditSettings { DisplayMember = "Descripcion", ValueMember = "idAccion" };
            beAcciones = new BarEditItem { Name = "beAcciones", Content = "Acciones", EditSettings = cbAcciones, EditWidth = 200 };
            Agrega(beAcciones);
            btAcciones = Boton("btAcciones", "Ejecutar", "Acciones");
            cbPlantillaAImprimir = new ComboBoxEditSettings { DisplayMember = "Descripcion", ValueMember = "idPlantilla" };
            bePlantilla = new BarEditItem { Name = "bePlantilla", Content = "Plantilla", EditSettings = cbPlantillaAImprimir, EditWidth = 200 };
            Agrega(bePlantilla);
            btImprimirPlantilla = Boton("btImprimirPlantilla", "Imprimir (F7)", "ImprimirPlantilla");
            MenuDiseño = new BarSubItem { Name = "MenuDiseño", Content = "Diseño" };
            Agrega(MenuDiseño);
            // Passing the sub-menu's links puts these two items inside Diseño instead of on the
            // bar.
            btGuardarDiseño = Boton("btGuardarDiseño", "Guardar diseño", "GuardarDiseño", MenuDiseño.ItemLinks);
            btEliminarDiseño = Boton("btEliminarDiseño", "Eliminar diseño", "EliminarDiseño", MenuDiseño.ItemLinks);
            btAyuda = Boton("btAyuda", "Ayuda", "Ayuda");
            siEstado = new BarStaticItem { Name = "siEstado", Content = "" };
            Agrega(siEstado);

            contenido = new Grid();
            // Collapsed until something makes it visible, so it takes no room while there are no
            // errors.
            lpMensajes = new ListBox { MaxHeight = 120, Visibility = Visibility.Collapsed, Foreground = System.Windows.Media.Brushes.DarkRed };
            var panel = new DockPanel();
            // Docked at the bottom and added before contenido: a DockPanel fills its remaining
            // space with the last child, so this order keeps the list at the bottom and lets
            // contenido take the rest; reversed, contenido would dock left and the list would
            // fill.
            DockPanel.SetDock(lpMensajes, Dock.Bottom);
            panel.Children.Add(lpMensajes);
            panel.Children.Add(contenido);
            // The BarManager wraps the panel so the bar is laid out together with the content, and
            // the BarManager itself becomes this control's content.
            BarraBotones.Content = panel;
            Content = BarraBotones;
        }

        /// <summary>
        /// Creates a button whose click forwards Orden, not its own name, to the host: btGuardar
        /// sends "Guardar". Enlaces null puts the link on the main bar.
        /// </summary>
        private BarButtonItem Boton(string Nombre, string Texto, string Orden, BarItemLinkCollection Enlaces = null)
        {
            var b = new BarButtonItem { Name = Nombre, Content = Texto };
            b.ItemClick += (s, e) => Anfitrion.Boton(Orden, s, e);
            Agrega(b, Enlaces);
            return b;
        }

        /// <summary>Adds the item to the toolbar, its link to the main bar or to Enlaces (a sub-menu's).</summary>
        private void Agrega(BarItem Item, BarItemLinkCollection Enlaces = null)
        {
            // The item is registered with the manager and a link to it is added separately; the
            // link name drops the first two characters of the item name, so "btNuevo" gives
            // "ilNuevo" and "siEstado" gives "ilEstado". An item name shorter than two characters
            // makes Substring throw.
            BarraBotones.Items.Add(Item);
            (Enlaces ?? BarraPrincipal.ItemLinks).Add(new BarItemLink { BarItemName = Item.Name, Name = "il" + Item.Name.Substring(2) });
        }

        /// <summary>
        /// These public handlers send the same command names as the matching buttons, so wiring one
        /// to another event has the same effect as a click.
        /// </summary>
        public void btGuardarYBuscar_ItemClick(object sender, ItemClickEventArgs e) { Anfitrion.Boton("GuardarYBuscar", sender, e); }
        public void btGuardar_ItemClick(object sender, ItemClickEventArgs e) { Anfitrion.Boton("Guardar", sender, e); }
        public void btBuscar_ItemClick(object sender, ItemClickEventArgs e) { Anfitrion.Boton("Buscar", sender, e); }
        public void btActualizar_ItemClick(object sender, ItemClickEventArgs e) { Anfitrion.Boton("Actualizar", sender, e); }
        public void btImprimirPlantilla_ItemClick(object sender, ItemClickEventArgs e) { Anfitrion.Boton("ImprimirPlantilla", sender, e); }
        public void btInvertir_ItemClick(object sender, ItemClickEventArgs e) { Anfitrion.Boton("Invertir", sender, e); }
        public void Nuevo(object sender, ItemClickEventArgs e) { Anfitrion.Boton("Nuevo", sender, e); }

        /// <summary>The current layouts of the screen's grids (unnamed grids as "tsRejilla-N").</summary>
        public DiseñoRejillas ObtieneDiseñoActual()
        {
            // n counts every grid, named or not, so an unnamed third grid after two named ones is
            // saved as "tsRejilla-3"; the numbers therefore depend on the order Rejillas yields.
            var d = new DiseñoRejillas();
            int n = 0;
            foreach (var g in Anfitrion.Rejillas)
            {
                n++;
                var ms = new MemoryStream();
                // Each layout is written to its own stream and copied out with ToArray, so every
                // DiseñoRejilla holds its own byte array.
                g.SaveLayoutToStream(ms);
                d.Rejillas.Add(new DiseñoRejilla { Rejilla = string.IsNullOrEmpty(g.Name) ? "tsRejilla-" + n : g.Name, Diseño = ms.ToArray() });
            }
            return d;
        }

        /// <summary>Shows or hides the action and template lists: shown only when they hold items.</summary>
        internal void EstableceVisibilidadListas(Permisos p)
        {
            // The action list and its run button are shown together, only when the list has at
            // least one entry.
            bool acciones = Cuenta(cbAcciones.ItemsSource) > 0;
            beAcciones.IsVisible = acciones;
            btAcciones.IsVisible = acciones;
            // Templates also need p.Impresion, so a non-empty template list without print
            // permission keeps both template items hidden; p must not be null, since it is read
            // here.
            bool plantillas = Cuenta(cbPlantillaAImprimir.ItemsSource) > 0 && p.Impresion;
            bePlantilla.IsVisible = plantillas;
            btImprimirPlantilla.IsVisible = plantillas;
        }

        private static int Cuenta(object Lista)
        {
            // A null or non-enumerable ItemsSource counts as 0; otherwise the whole sequence is
            // enumerated to count it.
            return (Lista as System.Collections.IEnumerable)?.Cast<object>().Count() ?? 0;
        }

        /// <summary>Applies a toolbar state.</summary>
        internal void Aplica(EstadoBotones b)
        {
            // Only these six buttons and the status text follow the state; Buscar, the action and
            // template items, Ayuda and the design menu keep their enabled state.
            btNuevo.IsEnabled = b.Nuevo;
            btGuardar.IsEnabled = b.Guardar;
            // Save-and-search has no flag of its own and is enabled exactly when Guardar is.
            btGuardarYBuscar.IsEnabled = b.Guardar;
            btEliminar.IsEnabled = b.Eliminar;
            btActualizar.IsEnabled = b.Actualizar;
            btExportar.IsEnabled = b.Exportar;
            siEstado.Content = b.Texto;
        }
    }
}
