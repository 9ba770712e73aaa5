using System;
using System.Collections.Generic;
using System.Data.Entity.Core.Objects;
using System.Linq;
using DevExpress.Xpf.Docking;
using Microsoft.VisualBasic.CompilerServices;

namespace zendaVex
{
    /// <summary>
    /// Session values and helpers of the framework. A module for VB (StandardModule), so the
    /// program may write a bare "dm" under "Imports zendaVex".
    /// </summary>
    [StandardModule]
    public static class Comun
    {
        /// <summary>State of a tsUserControl screen; the other names are aliases the screens use.</summary>
        public enum EstadosAplicacion
        {
            Nuevo = 0,
            ModificandoRegistro = 1,
            AplicacionSinIndice = 2,
            SinDatos = 3,
            Buscando = 4,
            Lectura = 5,
            Navegar = 6,
            OK = 7,
            PuestoTrabajoEnPersona = 8,
            SeleccionandoRegistro = 9,
            Nuevos = Nuevo,
            Modificando = ModificandoRegistro,
            Modificar = ModificandoRegistro,
            Modificado = ModificandoRegistro
        }

        /// <summary>The main window's layout manager (set at start, or from the first document group used).</summary>
        public static DockLayoutManager dm;

        /// <summary>
        /// Asks the screens open in the tabs under Parent (a layout group; else the whole layout of dm) to reload their data after a save,
        /// except the tab tagged TagExcluido. TagsARefrescar (a String() or Nothing) limits it to
        /// the tabs whose tag starts with one of them.
        /// </summary>
        public static void RefrescaAplicaciones(object Parent, object TagsARefrescar, string TagExcluido)
        {
            var raiz = Parent as BaseLayoutItem ?? dm?.LayoutRoot;
            var tags = TagsARefrescar as IEnumerable<string>;
            foreach (var panel in Paneles(raiz).ToList())
            {
                string tag = panel.Tag == null ? "" : panel.Tag.ToString();
                if (tag == TagExcluido) continue;
                if (tags != null && !tags.Any(t => t != null && tag.StartsWith(t, StringComparison.OrdinalIgnoreCase))) continue;
                var anfitrion = (panel.Content as f)?.Anfitrion;
                try { anfitrion?.Refrescar(); }
                catch (Exception) { /* a screen that cannot reload keeps its data */ }
            }
        }

        private static IEnumerable<LayoutPanel> Paneles(BaseLayoutItem item)
        {
            if (item is LayoutPanel lp) { yield return lp; yield break; }
            if (item is LayoutGroup g)
                foreach (var hijo in g.Items.ToList())
                    foreach (var p in Paneles(hijo)) yield return p;
        }

        /// <summary>The user's rights on a permission code (see LecturaPermisos).</summary>
        public static Permisos ObtienePermisos(ObjectContext bd, string Codigo, int idUsuario)
        {
            return LecturaPermisos.Obtiene(bd, Codigo, idUsuario);
        }
    }
}
