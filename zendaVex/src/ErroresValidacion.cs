using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using DevExpress.Xpf.Editors;
using DevExpress.XtraEditors.DXErrorProvider;

namespace zendaVex
{
    /// <summary>One validation error of a screen, keyed (e.g. "nif" or "TSGC-3:clave").</summary>
    public class ErrorValidacion
    {
        public string Clave { get; set; }
        public object Control { get; set; }
        public object Mensaje { get; set; }
        public object Datos { get; set; }
        public ErrorType Tipo { get; set; }

        public ErrorValidacion(string Clave, object Control, object Mensaje, object Datos, ErrorType Tipo)
        {
            this.Clave = Clave; this.Control = Control; this.Mensaje = Mensaje; this.Datos = Datos; this.Tipo = Tipo;
        }

        public override string ToString() { return Mensaje == null ? "" : Mensaje.ToString(); }
    }

    /// <summary>The errors of a screen, listed in its container's message list.</summary>
    public class ErroresValidacion
    {
        private readonly ListBox lista;
        private readonly Dictionary<string, ErrorValidacion> errores = new Dictionary<string, ErrorValidacion>();

        public ErroresValidacion(ListBox lpMensajes) { lista = lpMensajes; }

        public int Count => errores.Count;

        /// <summary>Adds (or replaces) the error of its key; marks the editor's validation as failed when e is given.</summary>
        public void AgregaError(ErrorValidacion Error, ValidationEventArgs e)
        {
            errores[Error.Clave ?? ""] = Error;
            if (e != null)
            {
                e.IsValid = false;
                e.ErrorContent = Error.Mensaje;
            }
            Muestra();
        }

        public void EliminaError(string Clave)
        {
            if (errores.Remove(Clave ?? "")) Muestra();
        }

        /// <summary>Removes every error whose key starts with PrefijoClave.</summary>
        public void LimpiarErrores(string PrefijoClave)
        {
            foreach (var k in errores.Keys.Where(k => k.StartsWith(PrefijoClave ?? "")).ToList())
                errores.Remove(k);
            Muestra();
        }

        private void Muestra()
        {
            if (lista == null) return;
            lista.ItemsSource = errores.Values.Select(x => x.ToString()).ToList();
            lista.Visibility = errores.Count > 0 ? Visibility.Visible : Visibility.Collapsed;
        }
    }
}
