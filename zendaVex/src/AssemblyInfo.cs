using System.Runtime.CompilerServices;
using System.Windows.Markup;

// XAML of the program maps this URI onto the zendaVex namespace (ucLegislatura.xaml, ucHorarios.xaml).
[assembly: XmlnsDefinition("http://www.zalnotec.com/zendavex/2010/xaml/presentation", "zendaVex")]
[assembly: InternalsVisibleTo("zendaVex.Tests")]
