/*
 * Static styling helpers that give ScottPlot controls a dark theme. The string overload parses hex
 * colors and delegates to the Color overload. That overload restyles the title and applies the
 * axis style, with date-time ticks and optional fixed Y limits. It also fixes top and right axis
 * sizes and colors the major grid. The meter analysis style reuses it and hides the X grid lines.
 * The simple diagram style sets the same colors directly but hides the legend and disables user
 * input.
 */
using ScottPlot;
using ScottPlot.AxisRules;
using ScottPlot.Palettes;

namespace IxvaNor.Library.ViewModels.Base
{
    public class ScottPlotViewModelBase : ViewModelBase
    {
        #region Helpers

        #region Static methods
        /// <summary>
        /// The default hex values match the figure, data and axis colors used by the other helpers
        /// here.
        /// </summary>
        public static void SetPlotControlStyle(IPlotControl plotControl, string figureBackground = "#131519", string dataBackground = "#262626", string axesColor = "#95b8bf", bool isFrameless = false, double? staticYMin = null, double? staticYMax = null)
            => SetPlotControlStyle(plotControl, Color.FromHex(figureBackground), Color.FromHex(dataBackground), Color.FromHex(axesColor), isFrameless, staticYMin, staticYMax);

        public static void SetPlotControlStyle(IPlotControl plotControl, Color figureBackground, Color dataBackground, Color axesColor, bool isFrameless = false, double? staticYMin = null, double? staticYMax = null)
        {
            plotControl.Plot.Axes.Title.Label.Bold = false;
            plotControl.Plot.Axes.Title.Label.OffsetY = -6;
            // This path always passes true for dateTimeBottom, so the bottom axis gets date-time
            // ticks.
            SetDefaultAxisStyle(plotControl, figureBackground, dataBackground, axesColor, true, isFrameless, staticYMin, staticYMax);
            // Locking the top and right axis sizes keeps the data area from shifting as those axes
            // change.
            plotControl.Plot.Axes.Top.LockSize(1);
            plotControl.Plot.Axes.Right.LockSize(5);
            plotControl.Plot.Grid.MajorLineColor = Color.FromHex("#0e3d54");
        }

        public static void SetDefaultAxisStyle(IPlotControl plotControl, Color figureBackground, Color dataBackground, Color axesColor, bool dateTimeBottom = true, bool isFrameless = false, double? staticYMin = null, double? staticYMax = null)
        {
            if(dateTimeBottom) plotControl.Plot.Axes.DateTimeTicksBottom(); else plotControl.Plot.Axes.NumericTicksBottom();
            if (isFrameless) plotControl.Plot.Layout.Frameless();
            
            // The predicate matches every non-null rule, clearing old limits so repeated calls do
            // not stack rules.
            plotControl.Plot.Axes.Rules.RemoveAll(x => x is not null);
            // For example, staticYMin 0 and staticYMax 100 hold the left axis bottom at 0 and top
            // at 100 while the user pans or zooms.
            if(staticYMin is not null) plotControl.Plot.Axes.Rules.Add(new LockedBottom(plotControl.Plot.Axes.Left, (double)staticYMin));
            if (staticYMax is not null) plotControl.Plot.Axes.Rules.Add(new LockedTop(plotControl.Plot.Axes.Left, (double)staticYMax));

            plotControl.Plot.FigureBackground.Color = figureBackground;
            plotControl.Plot.DataBackground.Color = dataBackground;
            plotControl.Plot.Axes.Color(axesColor);
        }

        public static void SetMeterAnalasysPlotStyle(IPlotControl wpfPlot)
        {
            SetPlotControlStyle(wpfPlot, "#131519", "#262626", "#95b8bf");
            // Hides only the grid lines tied to the X axis; the Y grid stays visible.
            wpfPlot.Plot.Grid.XAxisStyle.IsVisible = false;
        }
        public static void SetSimpleDiagramPlotStyle(IPlotControl wpfPlot)
        {
            wpfPlot.Plot.HideLegend();
            wpfPlot.Plot.Axes.Top.LockSize(1);
            wpfPlot.Plot.Axes.Right.LockSize(4);
            wpfPlot.Plot.Axes.DateTimeTicksBottom();
            // Uses the same palette that ColorProvider selects by name, so both color sources
            // agree.
            wpfPlot.Plot.Add.Palette = new Microcharts();
            // Turns off mouse and keyboard interaction and the double-click benchmark, so the
            // diagram stays display-only.
            wpfPlot.UserInputProcessor.Disable();
            wpfPlot.UserInputProcessor.DoubleLeftClickBenchmark(false);
            wpfPlot.Plot.FigureBackground.Color = Color.FromHex("#131519");
            wpfPlot.Plot.DataBackground.Color = Color.FromHex("#262626");
            wpfPlot.Plot.Axes.Color(Color.FromHex("#95b8bf"));
            wpfPlot.Plot.Grid.MajorLineColor = Color.FromHex("#0e3d54");
        }
        #endregion
        #endregion
    }
}
