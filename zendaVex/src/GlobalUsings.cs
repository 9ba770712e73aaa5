// tsUserControl.cs names EstadosAplicacion unqualified: it is nested in the module-like Comun.
global using static zendaVex.Comun;
