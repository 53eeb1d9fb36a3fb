/*
 * Drives a WPF meter-analysis view by creating two ScottPlot WPF plot controls and connecting
 * their mouse input to the shared plotting logic inherited from the base view model. Mouse moves
 * over the main plot are converted to whole-pixel System.Drawing points and handed to the base
 * MouseMove. Leaving the plot clears any bar or scatter highlight. The mouse wheel is swallowed so
 * the plot never zooms. An export command writes the current meter data table to an Excel file
 * chosen by the user.
 */
using ClosedXML.Excel;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using ScottPlot.WPF;
using GalreRio;
using SiMon_Classes;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Services.Notifications;
using IxvaNor.Library.Interfaces;
using IxvaNor.Library.Models;
using IxvaNor.Library.ViewModels.Base;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using SaveFileDialog = System.Windows.Forms.SaveFileDialog;
using DialogResult = System.Windows.Forms.DialogResult;

namespace IxvaNor.Controls.WPF.ViewModels
{
    public partial class MeterAnalasysControlViewModel : MeterAnalasysControlViewModelBase
    {
        /// <summary>
        /// Both plot controls are assigned before the event hookup and the plot setup calls that
        /// follow, so those calls find them in place.
        /// </summary>
        public MeterAnalasysControlViewModel(IMessenger messenger,
            clsCacheBase cache,
            IWebsocketSender websocketSender,
            ILanguageProvider languageProvider,
            INotificationManagerService notificationService,
            ILocalStorageService localStorageService,
            bool readOnly = false) : base(messenger, cache, websocketSender, languageProvider, notificationService, localStorageService, readOnly)
        {
            this._PlotControl = new ScottPlot.WPF.WpfPlot();
            this._StandardDeviationPlotControl = new ScottPlot.WPF.WpfPlot();

            RegisterWpfPlotEvents();

            this.ResetPlot();
            this.CreateStandardDeviationPlot();
        }
        private void RegisterWpfPlotEvents()
        {
            // Handlers are attached only when the plot control is a WpfPlot; otherwise the view
            // gets no hover behaviour.
            if (PlotControl is WpfPlot wpfPlot)
            {
                wpfPlot.MouseMove += PlotControl_MouseMove;
                wpfPlot.MouseLeave += PlotControl_MouseLeave;

                // The handler is an anonymous lambda, so it cannot be detached later.
                wpfPlot.PreviewMouseWheel += (s, e) =>
                {
                    e.Handled = true; // Prevents ScottPlot Zoom behaviour
                };
            }
        }
        /// <summary>
        /// The null checks let this run safely even when no hover highlight was ever drawn. It then
        /// refreshes once so no stale highlight stays visible.
        /// </summary>
        private void PlotControl_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            if (_LastHighlightedBar != null)
                _LastHighlightedBar.LineWidth = 0;

            if (_BarHighlightValueText != null)
                PlotControl.Plot.Remove(_BarHighlightValueText);

            if (_ScatterHighlightValueText != null)
                PlotControl.Plot.Remove(_ScatterHighlightValueText);

            PlotControl.Refresh();
        }
        private void PlotControl_MouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
            if (PlotControl is WpfPlot wpfPlot)
            {
                // The position is relative to the plot control, and the cast below truncates
                // fractions, so 12.7 becomes 12.
                Point pos = e.GetPosition(wpfPlot);

                // convert to the same type of System.Drawing foo we had in WinForms:
                var drawingPoint = new System.Drawing.Point((int)pos.X, (int)pos.Y);

                MouseMove(drawingPoint); // reuse the same logic
            }
        }

        [RelayCommand]
        private void ExportCurrentSelection()
        {
            // Export goes ahead if at least one selected meter has data; an empty selection shows
            // the message instead.
            if (!this.SelectedMeters.Any(x => x.FetchingResult.HasData))
            {
                this.ShowGenericInformation("No data to export", "Keine Daten zum exportieren");
                return;
            }
            SaveFileDialog saveFileDialog = new SaveFileDialog
            {
                Filter = "Excel file (*.xlsx)|*.xlsx",
                Title = "Save Excel File",
                FileName = "Export"
            };
            // Cancelling the dialog returns without creating or writing a workbook.
            if (saveFileDialog.ShowDialog() != DialogResult.OK)
                return;

            var workbook = new XLWorkbook();
            workbook.AddWorksheet(this.MeterDataTable, "Data");

            workbook.SaveAs(saveFileDialog.FileName);

            // The success message appears only after SaveAs has returned.
            this.ShowGenericSuccess("Successfully exported current meter analasys", "Aktuelle Zähleranalyse erfolgreich exportiert");
        }
    }
}
