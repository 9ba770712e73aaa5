using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using DevExpress.Xpf.Core;
using DevExpress.Xpf.Docking;
using DevExpress.XtraReports.UI;
using norbeno.Datos;

namespace zendaVex
{
    /// <summary>A plain window that hosts a screen outside the tabs.</summary>
    public class dxwGenerica : DXWindow
    {
        public dxwGenerica() { Width = 1000; Height = 700; WindowStartupLocation = WindowStartupLocation.CenterScreen; }
    }

    /// <summary>Loading splash: shows the state text given to DXSplashScreen.SetState.</summary>
    public class SplashScreenJalberen : Window
    {
        public SplashScreenJalberen()
        {
            WindowStyle = WindowStyle.None; ResizeMode = ResizeMode.NoResize; SizeToContent = SizeToContent.WidthAndHeight; ShowInTaskbar = false;
            var t = new TextBlock { Margin = new Thickness(30), MinWidth = 300 };
            t.SetBinding(TextBlock.TextProperty, new System.Windows.Data.Binding());
            Content = t;
        }
    }

    public class SplashScreenTecnosis : SplashScreenJalberen { }

    /// <summary>Asks the user for a text of at most LongitudMaxima characters; ShowDialog is True on OK.</summary>
    public class tsInputBox : DXWindow
    {
        private readonly TextBox texto;
        public string Valor => texto.Text;

        public tsInputBox(string Titulo, string ValorInicial, int LongitudMaxima)
        {
            Title = Titulo; SizeToContent = SizeToContent.WidthAndHeight; WindowStartupLocation = WindowStartupLocation.CenterScreen;
            texto = new TextBox { Text = ValorInicial ?? "", MinWidth = 350, Margin = new Thickness(10) };
            if (LongitudMaxima > 0) texto.MaxLength = LongitudMaxima;
            var ok = new Button { Content = "Aceptar", IsDefault = true, Margin = new Thickness(10), MinWidth = 80 };
            ok.Click += (s, e) => DialogResult = true;
            var cancelar = new Button { Content = "Cancelar", IsCancel = true, Margin = new Thickness(10), MinWidth = 80 };
            var botones = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            botones.Children.Add(ok); botones.Children.Add(cancelar);
            var panel = new StackPanel();
            panel.Children.Add(texto); panel.Children.Add(botones);
            Content = panel;
        }
    }

    /// <summary>Messages to the user.</summary>
    public static class General
    {
        public static void Aviso(string Mensaje) { DXMessageBox.Show(Mensaje, "Aviso"); }
    }

    /// <summary>Shows a PDF: it is kept in a temporary file and opened in the system viewer.</summary>
    public class ucPDFViewer : UserControl
    {
        public ucPDFViewer(Stream Pdf)
        {
            string fichero = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".pdf");
            using (var fs = File.Create(fichero)) Pdf.CopyTo(fs);
            var abrir = new Button { Content = "Abrir " + Path.GetFileName(fichero), Margin = new Thickness(20), HorizontalAlignment = HorizontalAlignment.Left };
            abrir.Click += (s, e) => Process.Start(fichero);
            Content = abrir;
        }
    }

    /// <summary>A generic list in a tab.</summary>
    public static class ucListado
    {
        /// <summary>Shows Datos in a grid with a column per property, in a new tab of DocumentGroup.</summary>
        public static void MuestraListado(object Datos, string Titulo, DocumentGroup DocumentGroup, DatosConfiguracionCliente dcfg, DatosConexionCliente dcn, DatosSesionCliente dsc, object FuncionAyuda, object FuncionDiseño)
        {
            var gc = new tsGridControl { AutoGenerateColumns = DevExpress.Xpf.Grid.AutoGenerateColumnsMode.AddNew, ItemsSource = Datos };
            gc.View = new DevExpress.Xpf.Grid.TableView();
            var panel = new DocumentPanel { Caption = Titulo, Content = gc, ClosingBehavior = ClosingBehavior.ImmediatelyRemove };
            DocumentGroup.Items.Add(panel);
            if (Comun.dm == null) Comun.dm = LayoutItemsHelper.GetDockLayoutManager(DocumentGroup);
            Comun.dm?.DockController.Activate(panel);
        }
    }

    /// <summary>Report helpers.</summary>
    public static class tsXtraReport
    {
        /// <summary>Fills a saved report layout with DataSource (and the values of a Hashtable of parameters) and writes it as PDF.</summary>
        public static void ExportarAPDF(byte[] Plantilla, object DataSource, string FicheroPDF, object Parametros)
        {
            var informe = XtraReport.FromStream(new MemoryStream(Plantilla), true);
            informe.DataSource = DataSource;
            if (Parametros is IDictionary d)
                foreach (DictionaryEntry p in d)
                    foreach (var par in informe.Parameters.Where(x => x.Name == p.Key.ToString())) par.Value = p.Value;
            using (var fs = File.Create(FicheroPDF)) informe.ExportToPdf(fs);
        }
    }
}
