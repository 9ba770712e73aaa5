using System;
using System.ComponentModel;
using System.Data.Entity.Core.Objects;
using norbeno.Datos;

namespace zendaVex
{
    // One hierarchy that fits every Implements clause of the screens: each member is declared
    // once, so "Implements IApLineas.X" is never ambiguous, and IApCabLin does not inherit the
    // list members (Nuevo, ObtieneRejilla, EstableceDataContext, ObtieneCampoIndice).

    /// <summary>A screen bound to a database: its context and the user's rights on it.</summary>
    public interface IApDoc
    {
        /// <summary>Opens the screen's context; runs before ObtienePermisos.</summary>
        ObjectContext ObtieneContexto(DatosConexionCliente dcn);
        Permisos ObtienePermisos();
    }

    /// <summary>A screen that shows a list in a grid.</summary>
    public interface ILista
    {
        string Titulo { get; }
        tsGridControl ObtieneRejilla();
    }

    /// <summary>A screen that loads its rows itself.</summary>
    public interface IDataContext
    {
        void EstableceDataContext(ref object DataContext, bool BackGround = false);
    }

    /// <summary>A screen over one base table, whose rows are keyed by ObtieneCampoIndice.</summary>
    public interface ITabla : IApDoc
    {
        string NombreTablaBase { get; }
        string ObtieneCampoIndice();
        /// <summary>Opens the editor of a new record.</summary>
        void Nuevo();
    }

    public interface IApLbase : ITabla, ILista { }
    public interface IApLribbon : ILista { }
    public interface ICambioDatacontext : ITabla, IDataContext { }
    public interface ILineas : ITabla, ILista { }

    /// <summary>A list screen driven by an ApLineas.</summary>
    public interface IApLineas : ILineas, ICambioDatacontext, IApLbase, IApLribbon
    {
        /// <summary>Called first: the screen keeps its ApLineas to receive its events.</summary>
        void EstableceApLin(ApLineas ApLin);
    }

    /// <summary>A task over one record of a base table.</summary>
    public interface ITarea
    {
        string Titulo { get; }
        /// <summary>Name of the key property (e.g. "IDVALNOMINA"); "" when the screen has none.</summary>
        string CampoIndice { get; }
        string NombreTablaBase { get; }
    }

    /// <summary>A header/lines screen (edits one record) driven by an ApCabLin.</summary>
    public interface IApCabLin : ITarea, IApDoc
    {
        /// <summary>Called first: the screen keeps its ApCabLin to receive its events.</summary>
        void EstableceApCabLin(ApCabLin ApCabLin);
        string ObtieneTituloPestaña();
        /// <summary>Fills the lookup lists of the editors.</summary>
        void EstableceOrigenDatosAuxiliares(bool BackGround = false);
        /// <summary>Nothing gives a new, unattached entity; a key gives the loaded one.</summary>
        object ObtieneDataContext(object ValorCampoIndice, bool BackGround = false);
    }

    /// <summary>A background job run inside a VentanaProgreso.</summary>
    public interface IVentanaProgreso
    {
        /// <summary>Shows the progress window; False when the user cancelled.</summary>
        bool Iniciar();
        /// <summary>Asks the user; True = cancel the job.</summary>
        bool Cancelar();
        /// <summary>The work; reports TareaProgreso rows and honours CancellationPending.</summary>
        void IniciarTareas(BackgroundWorker Worker);
        VentanaProgreso VentanaProgreso { get; set; }
        /// <summary>The job's last error (a cancellation is not one).</summary>
        Exception ex { get; set; }
    }
}
