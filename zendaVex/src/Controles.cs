using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using DevExpress.Xpf.Editors;
using DevExpress.Xpf.Grid;
using DevExpress.Xpf.LayoutControl;

namespace zendaVex
{
    /// <summary>The framework's grid: a GridControl with selection and delete events, read-only switching and PropiedadesTS.</summary>
    public class tsGridControl : GridControl
    {
        public delegate void SeleccionCambiadaEventHandler(tsGridControl sender, GridSelectionChangedEventArgs e);
        public delegate void AntesEliminarEventHandler(tsGridControl gc, ref bool Cancelar);

        /// <summary>The selection changed.</summary>
        public event SeleccionCambiadaEventHandler SeleccionCambiada;
        /// <summary>Raised by the context menu's delete item (Tag "MI_ELIMINA"); Cancelar stops the grid's own delete.</summary>
        public event AntesEliminarEventHandler AntesEliminar;

        public PropiedadesTS PropiedadesTS { get; set; } = new PropiedadesTS();
        public bool ColumnGeneratorActivo { get; set; }
        /// <summary>Rights named in XAML (e.g. "Consulta": the grid only shows).</summary>
        public string Permisos { get; set; }
        public Brush BackColorAlternateRow { get; set; }
        public bool LockDescriptor { get; set; }
        public string Title { get; set; }
        // Options the program's XAML sets on the grid; they only concern its appearance and are kept, not applied.
        public int AutoExpandGroupsLevel { get; set; }
        public Orientation ChildGridOrientation { get; set; }
        public string DataRequestMode { get; set; }
        public string EditBehavior { get; set; }
        public int GroupCount { get; set; }
        public bool MasterRowsEnabled { get; set; }
        public bool ShowCheckBoxSelector { get; set; }
        public bool ShowColumnChooser { get; set; } = true;
        /// <summary>
        /// The grid's total summary. XAML may also name it with a text (TotalSummary="totDesglose"):
        /// the text names no items, so setting it leaves the collection as it is.
        /// </summary>
        [TypeConverter(typeof(ResumenConverter))]
        public new GridSummaryItemCollection TotalSummary { get { return base.TotalSummary; } set { } }

        private class ResumenConverter : TypeConverter
        {
            public override bool CanConvertFrom(ITypeDescriptorContext context, System.Type sourceType) => sourceType == typeof(string);
            public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value) => new GridSummaryItemCollection();
        }

        /// <summary>Columns added to Columns when the grid is initialised.</summary>
        public List<GridColumn> UnboundColumns { get; } = new List<GridColumn>();

        private bool? editable;

        public tsGridControl()
        {
            // A view that declares no columns gets them from its rows; one that sets AutoGenerateColumns keeps its own.
            AutoGenerateColumns = AutoGenerateColumnsMode.KeepOld;
            var elimina = new MenuItem { Header = "Eliminar", Tag = "MI_ELIMINA" };
            elimina.Click += (s, e) => EliminaFilaActual();
            ContextMenu = new ContextMenu();
            ContextMenu.Items.Add(elimina);
            SelectionChanged += (s, e) => SeleccionCambiada?.Invoke(this, e);
            Initialized += (s, e) =>
            {
                foreach (var c in UnboundColumns) Columns.Add(c);
                if (Permisos == "Consulta") EstableceSoloLectura();
            };
        }

        /// <summary>The selected rows.</summary>
        public IList ElementosSeleccionados => new ArrayList(SelectedItems.Cast<object>().ToList());

        private void EliminaFilaActual()
        {
            bool Cancelar = false;
            AntesEliminar?.Invoke(this, ref Cancelar);
            if (!Cancelar && CurrentItem != null && ItemsSource is IList l && !l.IsReadOnly && !l.IsFixedSize)
                l.Remove(CurrentItem);
        }

        /// <summary>Makes the grid read-only, remembering whether it allowed editing.</summary>
        public void EstableceSoloLectura()
        {
            if (View == null) return;
            if (editable == null) editable = View.AllowEditing;
            View.AllowEditing = false;
        }

        /// <summary>Gives back the editing the grid had before EstableceSoloLectura.</summary>
        public void ReEstableceValoresDefectoSoloLectura()
        {
            if (View == null) return;
            View.AllowEditing = editable ?? true;
        }

        /// <summary>Default filter popups of a grid's columns: appearance only, the defaults are kept.</summary>
        public static void EstableceFilterPopupModePredeterminados(tsGridControl grid) { }
    }

    public class tsGridColumn : GridColumn { }
    public class tsTableView : TableView { }
    public class tsTableViewIC : TableView { }

    /// <summary>A layout item holding one editor, with the field's PropiedadesTS.</summary>
    public class tsLayoutItem : LayoutItem
    {
        private PropiedadesTS propiedades = new PropiedadesTS();

        public string FieldName { get; set; }
        public object LabelContent { get; set; }
        public BindingMode BindingMode { get; set; } = BindingMode.TwoWay;

        /// <summary>NombreCampo defaults to FieldName, else to the path the editor's value is bound to.</summary>
        public PropiedadesTS PropiedadesTS
        {
            get
            {
                if (string.IsNullOrEmpty(propiedades.NombreCampo))
                    propiedades.NombreCampo = FieldName ?? (Content is BaseEdit be ? BindingOperations.GetBinding(be, BaseEdit.EditValueProperty)?.Path?.Path : null) ?? "";
                return propiedades;
            }
            set { propiedades = value; }
        }

        /// <summary>The editor's value.</summary>
        public object EditValue
        {
            get { return (Content as BaseEdit)?.EditValue; }
            set { if (Content is BaseEdit be) be.EditValue = value; }
        }
    }

    /// <summary>A field holder (the role of tsLayoutItem in older screens).</summary>
    public class CampoDatos : ContentControl
    {
        public int Indice { get; set; }
        public string NombreCampo { get { return PropiedadesTS.NombreCampo; } set { PropiedadesTS.NombreCampo = value; } }
        public PropiedadesTS PropiedadesTS { get; set; } = new PropiedadesTS();
    }

    /// <summary>Placeholder of the PDF processing panel (appearance only).</summary>
    public class tsPdfProcesar : UserControl { }

    /// <summary>Placeholder of the filter bar of tsPdfProcesar (appearance only).</summary>
    public class BarraConFiltro : UserControl { }
}
