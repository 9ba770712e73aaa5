using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;

namespace zendaVex
{
    /// <summary>Helpers shared by the screen hosts.</summary>
    internal static class Arbol
    {
        /// <summary>Every logical descendant of Padre, depth first in document order.</summary>
        public static IEnumerable<DependencyObject> Descendientes(DependencyObject Padre)
        {
            if (Padre == null) yield break;
            foreach (var hijo in LogicalTreeHelper.GetChildren(Padre).OfType<DependencyObject>())
            {
                yield return hijo;
                foreach (var d in Descendientes(hijo)) yield return d;
            }
        }

        /// <summary>
        /// Restores the saved layouts (Unicode XML of DiseñoRejillas) onto the grids; unnamed grids
        /// are matched as "tsRejilla-N" by position. A bad layout is reported and skipped.
        /// </summary>
        public static void CargaDiseños(byte[] Diseño, IEnumerable<tsGridControl> Rejillas, Action<Exception> Error)
        {
            if (Diseño == null) return;
            var Diseños = (DiseñoRejillas)norbeno.Utilidades.deserializar(System.Text.Encoding.Unicode.GetString(Diseño), typeof(DiseñoRejillas));
            int n = 0;
            foreach (var g in Rejillas)
            {
                n++;
                if (g.Name == "") g.Name = "tsRejilla-" + n;
                try
                {
                    var d = Diseños.Rejillas.FirstOrDefault(x => x.Rejilla == g.Name);
                    if (d != null) g.RestoreLayoutFromStream(new MemoryStream(d.Diseño));
                }
                catch (Exception ex) { Error?.Invoke(ex); }
            }
        }

        /// <summary>The texts of a Hashtable of messages, one per line.</summary>
        public static string Mensajes(System.Collections.Hashtable m)
        {
            return string.Join(Environment.NewLine, m.Values.Cast<object>().Select(v => v?.ToString()));
        }
    }
}
