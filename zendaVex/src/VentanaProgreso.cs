/*
 * Builds its layout in code: a progress bar, a Cancelar button and a list bound to the reported
 * rows. The work starts only once the window has loaded. Progress events fill the bar and list,
 * and completion records any error and closes the window. Until then, every close attempt is
 * turned into a cancel request.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using DevExpress.Xpf.Core;

namespace zendaVex
{
    /// <summary>
    /// Runs IVentana.IniciarTareas on a BackgroundWorker while it shows the reported TareaProgreso
    /// rows; closes when the work ends. Cancel asks IVentana.Cancelar and, if confirmed, requests
    /// cancellation (the job sees CancellationPending). Afterwards Cancelar tells whether the user
    /// cancelled and MensajeError holds the job's error, if any.
    /// </summary>
    public class VentanaProgreso : DXWindow
    {
        public IVentanaProgreso IVentana { get; set; }
        public string MensajeError { get; set; } = "";
        public bool Cancelar { get; set; }

        /// <summary>
        /// Both flags are required: ReportProgress and CancelAsync throw when their flag is off.
        /// </summary>
        private readonly BackgroundWorker worker = new BackgroundWorker { WorkerReportsProgress = true, WorkerSupportsCancellation = true };
        private readonly ObservableCollection<TareaProgreso> tareas = new ObservableCollection<TareaProgreso>();
        private readonly ProgressBar barra = new ProgressBar { Height = 20, Margin = new Thickness(10), Minimum = 0, Maximum = 100 };
        /// <summary>
        /// Set only on completion; it is what lets the Closing handler allow the window to close.
        /// </summary>
        private bool terminado;

        public VentanaProgreso()
        {
            Width = 600; Height = 400; WindowStartupLocation = WindowStartupLocation.CenterScreen;
            var lista = new ListBox { ItemsSource = tareas, DisplayMemberPath = "Descripcion", Margin = new Thickness(10) };
            var boton = new Button { Content = "Cancelar", Margin = new Thickness(10), HorizontalAlignment = HorizontalAlignment.Right, MinWidth = 80 };
            boton.Click += (s, e) => PideCancelar();
            var panel = new DockPanel();
            DockPanel.SetDock(barra, Dock.Top); DockPanel.SetDock(boton, Dock.Bottom);
            panel.Children.Add(barra); panel.Children.Add(boton); panel.Children.Add(lista);
            Content = panel;

            // IVentana must be assigned before the window loads; IniciarTareas runs off the UI
            // thread.
            worker.DoWork += (s, e) => IVentana.IniciarTareas(worker);
            worker.ProgressChanged += (s, e) =>
            {
                // The percentage is clamped to the bar's range, so 130 shows as 100 and -5 as 0.
                barra.Value = Math.Max(0, Math.Min(100, e.ProgressPercentage));
                if (e.UserState is TareaProgreso t) { tareas.Add(t); lista.ScrollIntoView(t); }
            };
            worker.RunWorkerCompleted += (s, e) =>
            {
                // Must precede Close, or the Closing handler would cancel the close and ask the
                // user again.
                terminado = true;
                // An exception thrown by the job takes precedence over the error it stored in
                // IVentana.ex.
                if (e.Error != null) MensajeError = e.Error.Message;
                else if (IVentana.ex != null) MensajeError = IVentana.ex.Message;
                Close();
            };
            Loaded += (s, e) => worker.RunWorkerAsync();
            Closing += (s, e) =>
            {
                if (terminado) return;
                // The window stays open until the worker returns, even after a confirmed cancel.
                e.Cancel = true;
                PideCancelar();
            };
        }

        private void PideCancelar()
        {
            // Once cancellation is pending, the user is not asked again.
            if (terminado || worker.CancellationPending) return;
            if (IVentana.Cancelar())
            {
                Cancelar = true;
                worker.CancelAsync();
            }
        }
    }
}
