using System;
using System.Collections.Generic;

namespace zendaVex
{
    /// <summary>The user's rights on one screen.</summary>
    public class Permisos
    {
        public bool Consultar { get; set; }
        public bool Nuevos { get; set; }
        public bool Modificar { get; set; }
        public bool Eliminar { get; set; }
        public bool Impresion { get; set; }
        public bool Exportar { get; set; }
        public bool Otros { get; set; }
    }

    /// <summary>
    /// State of a header/lines screen. The screens name the same few states in several ways, so
    /// the other names are aliases of Nuevo (a record being added), ModificandoRegistro (an
    /// existing record being edited), ModificandoRegistroDesdePanel (a record shown) and
    /// Navegando (a list with no current record).
    /// </summary>
    public enum EstadosCablin
    {
        Nuevo = 0,
        ModificandoRegistro = 1,
        ModificandoRegistroDesdePanel = 2,
        Navegando = 3,
        Alta = Nuevo,
        Insertando = Nuevo,
        Insertar = Nuevo,
        Modificando = ModificandoRegistro,
        Editando = ModificandoRegistro,
        Mantenimiento = ModificandoRegistro,
        Mostrando = ModificandoRegistroDesdePanel,
        Navegacion = Navegando,
        Consulta = Navegando
    }

    /// <summary>An entry of the "Acciones" list of a container.</summary>
    public class Accion
    {
        public int idAccion { get; set; }
        public string Descripcion { get; set; }
    }

    /// <summary>An entry of the print template list of a container.</summary>
    public class Plantilla
    {
        public int idPlantilla { get; set; }
        public string Descripcion { get; set; }
    }

    public enum TiposTareaProgresoEnum
    {
        Proceso,
        ErrorProceso
    }

    /// <summary>A step reported by a background job (the userState of ReportProgress).</summary>
    public class TareaProgreso
    {
        public int id { get; set; }
        public int Progreso { get; set; }
        public TiposTareaProgresoEnum Tipo { get; set; }
        public string Descripcion { get; set; }
        public DateTime FechaInicio { get; set; }
    }

    /// <summary>When a field or grid may be edited.</summary>
    public enum TiposModificacion
    {
        Modificable,
        NoModificable,
        ModificableEnNuevos,
        ModificableEnExistentes
    }

    /// <summary>Framework properties of a field or grid of a screen.</summary>
    public class PropiedadesTS
    {
        public string NombreCampo { get; set; } = "";
        /// <summary>Position of the control in the screen's visual tree (Enter navigation).</summary>
        public int NumeroObjeto { get; set; }
        public bool CapturarEnter { get; set; } = true;
        public bool UsualCorreccion { get; set; } = true;
        public TiposModificacion Modificable { get; set; } = TiposModificacion.Modificable;
    }

    /// <summary>A control that Enter navigation can focus.</summary>
    public class ObjetoSeleccionable
    {
        public PropiedadesTS PropiedadesTS { get; set; }
        public object Objeto { get; set; }
        public int TabIndex { get; set; }
    }

    public enum ModosEventosContexto
    {
        Automatico,
        Manual
    }

    /// <summary>Global options of the framework.</summary>
    public static class Configuracion
    {
        public static bool MostrarBotonCerrarEnPestaña { get; set; } = true;
        public static ModosEventosContexto ModoEventosContextoSavingChanges { get; set; } = ModosEventosContexto.Automatico;
    }

    public enum OperacionDiseñoEnum
    {
        Obtener,
        Guardar,
        Eliminar
    }

    /// <summary>The saved grid layouts of one screen (XML).</summary>
    public class DiseñoRejillas
    {
        public List<DiseñoRejilla> Rejillas { get; set; } = new List<DiseñoRejilla>();
    }

    public class DiseñoRejilla
    {
        /// <summary>The grid's Name, or "tsRejilla-N" for the N-th unnamed grid.</summary>
        public string Rejilla { get; set; }
        /// <summary>The grid's layout stream.</summary>
        public byte[] Diseño { get; set; }
    }

    /// <summary>An error with a code the caller can test (e.g. "PERMISO_DENEGADO").</summary>
    public class TSException : Exception
    {
        public string Codigo { get; }
        public TSException(string Message, string Codigo) : base(Message) { this.Codigo = Codigo; }
    }

    /// <summary>Ticks of a check column, kept by row key outside the data.</summary>
    public class SelectionHelper<T>
    {
        private readonly HashSet<T> seleccionados = new HashSet<T>();

        public bool GetIsSelected(T key) { return seleccionados.Contains(key); }

        public void SetIsSelected(int rowHandle, T key, bool value)
        {
            if (value) seleccionados.Add(key); else seleccionados.Remove(key);
        }
    }
}
