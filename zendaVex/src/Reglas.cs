using System;
using System.Collections;
using System.Data.Entity;
using System.Data.Entity.Core.Objects;
using System.Reflection;

namespace zendaVex
{
    // Framework rules kept free of WPF types (the screens and containers apply them), so that
    // they run, and are tested, without WPF.

    /// <summary>Which toolbar buttons are enabled.</summary>
    public sealed class EstadoBotones
    {
        public bool Nuevo, Guardar, Eliminar, Actualizar, Exportar, Imprimir;
        /// <summary>Text of the status item.</summary>
        public string Texto = "";
    }

    public static class ReglasBarra
    {
        /// <summary>
        /// Toolbar of a header/lines screen: New follows Nuevos except while a record is being
        /// added; Save follows Nuevos on a new record and Modificar otherwise (on a list, either);
        /// Delete follows Eliminar on an existing record or a list. A read-only screen saves,
        /// deletes and adds nothing.
        /// </summary>
        public static EstadoBotones ParaCabLin(EstadosCablin Estado, Permisos p, bool SoloLectura, string Descripcion)
        {
            var b = new EstadoBotones { Actualizar = true, Exportar = p.Exportar, Imprimir = p.Impresion };
            switch (Estado)
            {
                case EstadosCablin.Nuevo:
                    b.Texto = "Operación Actual: Añadiendo " + Descripcion;
                    b.Guardar = p.Nuevos;
                    break;
                case EstadosCablin.Navegando:
                    b.Texto = "Operación Actual: Consultando " + Descripcion;
                    b.Nuevo = p.Nuevos;
                    b.Guardar = p.Modificar | p.Nuevos;
                    b.Eliminar = p.Eliminar;
                    break;
                default:
                    b.Texto = (Estado == EstadosCablin.ModificandoRegistro ? "Operación Actual: Modificando " : "Operación Actual: Mostrando ") + Descripcion;
                    b.Nuevo = p.Nuevos;
                    b.Guardar = p.Modificar;
                    b.Eliminar = p.Eliminar;
                    break;
            }
            if (SoloLectura)
                b.Nuevo = b.Guardar = b.Eliminar = false;
            return b;
        }

        /// <summary>Toolbar of a list screen: New and Delete follow the rights.</summary>
        public static EstadoBotones ParaLineas(Permisos p)
        {
            return new EstadoBotones { Nuevo = p.Nuevos, Eliminar = p.Eliminar, Actualizar = true, Exportar = p.Exportar, Imprimir = p.Impresion };
        }

        /// <summary>A user without the Consultar right may not open the screen.</summary>
        public static void CompruebaAcceso(Permisos p, string Descripcion)
        {
            if (p == null || !p.Consultar)
                throw new TSException("Permiso de acceso a " + Descripcion + " Denegado", "PERMISO_DENEGADO");
        }

        /// <summary>
        /// Tab id of a header/lines screen: one tab per record. A new record gets "Tabla.Nuevo",
        /// so only one new tab opens when SoloUnNuevo; otherwise each new record gets its own tab.
        /// </summary>
        public static string IdPestaña(string Tabla, object ValorCampoIndice, bool SoloUnNuevo)
        {
            if (ValorCampoIndice != null)
                return Tabla + "." + ValorCampoIndice;
            return SoloUnNuevo ? Tabla + ".Nuevo" : Tabla + ".Nuevo." + Guid.NewGuid().ToString("N");
        }
    }

    /// <summary>The Diseño menu of the toolbar (f.MenuDiseño: "GuardarDiseño", "EliminarDiseño").</summary>
    public static class ReglasDiseño
    {
        /// <summary>
        /// Runs the item Orden through the screen's Diseño delegate (Llamada, given the operation and the layouts to keep):
        /// "GuardarDiseño" hands it the current layouts as the load reads them back (Unicode XML of DiseñoRejillas),
        /// "EliminarDiseño" none.
        /// </summary>
        public static void Ejecuta(string Orden, Func<DiseñoRejillas> Actual, Func<OperacionDiseñoEnum, byte[], byte[]> Llamada)
        {
            if (Orden == "EliminarDiseño")
            {
                Llamada(OperacionDiseñoEnum.Eliminar, null);
                return;
            }
            using (var w = new System.IO.StringWriter())
            {
                new System.Xml.Serialization.XmlSerializer(typeof(DiseñoRejillas)).Serialize(w, Actual());
                Llamada(OperacionDiseñoEnum.Guardar, System.Text.Encoding.Unicode.GetBytes(w.ToString()));
            }
        }
    }

    /// <summary>Handler of a "before" event: sets Cancelar or adds messages to MensajesError.</summary>
    public delegate void AntesOperacion(ref bool Cancelar, ref Hashtable MensajesError);

    /// <summary>Saving and deleting the current record of a screen through its context.</summary>
    public static class ProcesoEdicion
    {
        /// <summary>
        /// Order: Antes; stop if it cancelled or reported errors; a detached (new) entity is added
        /// to the set NombreTablaBase; SaveChanges; Despues. Returns True when nothing was saved;
        /// the reasons are left in MensajesError.
        /// </summary>
        public static bool Guardar(ObjectContext Contexto, object Entidad, string NombreTablaBase, AntesOperacion Antes, Action Despues, out Hashtable MensajesError)
        {
            MensajesError = new Hashtable();
            bool Cancelar = false;
            // POCO entities are tracked by snapshot: the states the Antes handlers read are brought up to date first.
            Contexto?.DetectChanges();
            Antes?.Invoke(ref Cancelar, ref MensajesError);
            if (MensajesError == null) MensajesError = new Hashtable();
            if (Cancelar || MensajesError.Count > 0) return true;
            try
            {
                if (Entidad != null && !(Entidad is IEnumerable) && EstadoDe(Contexto, Entidad) == EntityState.Detached)
                    Contexto.AddObject(NombreTablaBase, Entidad);
                Contexto.SaveChanges();
            }
            catch (Exception ex)
            {
                MensajesError["Guardar"] = MensajeCompleto(ex);
                return true;
            }
            Despues?.Invoke();
            return false;
        }

        /// <summary>
        /// Order: Antes; stop if it cancelled or reported errors; DeleteObject (a record never
        /// saved is only forgotten); SaveChanges; Despues. Returns True when nothing was deleted.
        /// </summary>
        public static bool Eliminar(ObjectContext Contexto, object Entidad, AntesOperacion Antes, Action Despues, out Hashtable MensajesError)
        {
            MensajesError = new Hashtable();
            bool Cancelar = false;
            Antes?.Invoke(ref Cancelar, ref MensajesError);
            if (MensajesError == null) MensajesError = new Hashtable();
            if (Cancelar || MensajesError.Count > 0) return true;
            try
            {
                if (EstadoDe(Contexto, Entidad) != EntityState.Detached)
                {
                    Contexto.DeleteObject(Entidad);
                    Contexto.SaveChanges();
                }
            }
            catch (Exception ex)
            {
                MensajesError["Eliminar"] = MensajeCompleto(ex);
                return true;
            }
            Despues?.Invoke();
            return false;
        }

        private static EntityState EstadoDe(ObjectContext Contexto, object Entidad)
        {
            ObjectStateEntry e;
            return Contexto.ObjectStateManager.TryGetObjectStateEntry(Entidad, out e) ? e.State : EntityState.Detached;
        }

        private static string MensajeCompleto(Exception ex)
        {
            while (ex.InnerException != null) ex = ex.InnerException;
            return ex.Message;
        }

        /// <summary>Value of a public property, found by name regardless of case (Nothing if absent).</summary>
        public static object ValorPropiedad(object Objeto, string Propiedad)
        {
            if (Objeto == null || string.IsNullOrEmpty(Propiedad)) return null;
            var pi = Objeto.GetType().GetProperty(Propiedad, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            return pi?.GetValue(Objeto, null);
        }
    }
}

namespace zendaVex
{
    using System.Data.Entity.Core.EntityClient;
    using System.Data.Entity.Core.Metadata.Edm;
    using System.Linq;

    /// <summary>Facts read from a context's model.</summary>
    public static class Metadatos
    {
        /// <summary>Maximum length of the column Campo of the set (or table) Tabla; 0 when the model gives none.</summary>
        public static int LongitudMaxima(ObjectContext bd, string Tabla, string Campo)
        {
            var mw = (bd.Connection as EntityConnection)?.GetMetadataWorkspace() ?? bd.MetadataWorkspace;
            foreach (var espacio in new[] { DataSpace.SSpace, DataSpace.CSpace })
            {
                if (!mw.TryGetItemCollection(espacio, out _)) continue;
                foreach (var conjunto in mw.GetItems<EntityContainer>(espacio).SelectMany(c => c.BaseEntitySets))
                {
                    if (!string.Equals(conjunto.Name, Tabla, StringComparison.OrdinalIgnoreCase) && !string.Equals(conjunto.Table, Tabla, StringComparison.OrdinalIgnoreCase)) continue;
                    var p = conjunto.ElementType.Members.OfType<EdmProperty>().FirstOrDefault(m => string.Equals(m.Name, Campo, StringComparison.OrdinalIgnoreCase));
                    if (p != null && p.MaxLength.HasValue) return p.MaxLength.Value;
                }
            }
            return 0;
        }
    }
}

namespace zendaVex
{
    using System.Data.Common;
    using System.Data.Entity.Core.Metadata.Edm;
    using System.Globalization;
    using System.Linq;

    /// <summary>Reading a user's rights from the authorisation sets of a context.</summary>
    public static class LecturaPermisos
    {
        private const string Campos = "x.PERMITIRCONSULTAS, x.PERMITIRNUEVOS, x.PERMITIRMODIFICACIONES, x.PERMITIRELIMINACIONES, x.PERMITIRIMPRESIONES, x.OTROSPERMISOS";

        /// <summary>
        /// The rights of idUsuario on the permission Codigo: the user's own authorisation
        /// (AUTORIZACIONESUSUARIOS), else the one of the user's group (AUTORIZACIONESGRUPOS through
        /// USUARIOS.IDGRUPO), else none. Export follows the print right.
        /// </summary>
        public static Permisos Obtiene(ObjectContext bd, string Codigo, int idUsuario)
        {
            var fila = bd.CreateQuery<DbDataRecord>("SELECT " + Campos + " FROM " + Conjunto(bd, "AUTORIZACIONESUSUARIOS") + " AS x WHERE x.PERMISOS.CODIGOPERMISO = @Codigo AND x.IDUSUARIO = @idUsuario",
                new ObjectParameter("Codigo", Codigo), new ObjectParameter("idUsuario", idUsuario)).AsEnumerable().FirstOrDefault();
            if (fila == null)
                fila = bd.CreateQuery<DbDataRecord>("SELECT " + Campos + " FROM " + Conjunto(bd, "AUTORIZACIONESGRUPOS") + " AS x, " + Conjunto(bd, "USUARIOS") + " AS u WHERE u.IDUSUARIO = @idUsuario AND x.IDGRUPO = u.IDGRUPO AND x.PERMISOS.CODIGOPERMISO = @Codigo",
                    new ObjectParameter("Codigo", Codigo), new ObjectParameter("idUsuario", idUsuario)).AsEnumerable().FirstOrDefault();
            var p = new Permisos();
            if (fila == null) return p;
            p.Consultar = Si(fila[0]); p.Nuevos = Si(fila[1]); p.Modificar = Si(fila[2]); p.Eliminar = Si(fila[3]); p.Impresion = Si(fila[4]); p.Otros = Si(fila[5]);
            p.Exportar = p.Impresion;
            return p;
        }

        /// <summary>The entity set of an entity type, as Entity SQL names it.</summary>
        private static string Conjunto(ObjectContext bd, string Tipo)
        {
            var c = bd.MetadataWorkspace.GetEntityContainer(bd.DefaultContainerName, DataSpace.CSpace);
            var s = c.BaseEntitySets.FirstOrDefault(x => string.Equals(x.ElementType.Name, Tipo, StringComparison.OrdinalIgnoreCase))
                 ?? c.BaseEntitySets.First(x => string.Equals(x.Name, Tipo, StringComparison.OrdinalIgnoreCase));
            return "[" + c.Name + "].[" + s.Name + "]";
        }

        /// <summary>A flag column: Boolean, a number (non-zero = yes) or a text ("S", "SI", "True", "1").</summary>
        private static bool Si(object v)
        {
            if (v == null || v is DBNull) return false;
            if (v is string s)
            {
                s = s.Trim().ToUpperInvariant();
                if (s == "S" || s == "SI") return true;
                if (double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, out double d)) return d != 0;
                return bool.TryParse(s, out bool b) && b;
            }
            return Convert.ToBoolean(v, CultureInfo.InvariantCulture);
        }
    }
}
