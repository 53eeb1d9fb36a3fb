/*
 * Hands out plot colors per diagram view model from one shared instance, tracking for each diagram
 * which colors of the "Microcharts" palette are free. A diagram's entry is created on first use
 * with every palette color marked free. GetColor takes the first free entry and marks it used, or
 * returns a random hue once all are taken. SetNotAvailableColors and SetColorToAvailable flip
 * entries by comparing red, green and blue only, so alpha is ignored.
 */
using ScottPlot;
using IxvaNor.Library.ViewModels.Base;

namespace IxvaNor.Library.Services
{
    public class ColorProvider
    {
        #region Properties

        /// <summary>
        /// Creates the instance on the first call and returns that same one until ResetInstance
        /// clears the field.
        /// </summary>
        public static ColorProvider GetInstance() 
        {
            _Instance ??= new ColorProvider();
            return _Instance;
        }
        #endregion

        #region Fields
        private static ColorProvider? _Instance;
        private readonly ScottPlot.IPalette _ColorPalette;
        /// <summary>
        /// Per diagram, maps each palette color to true while free and false while assigned; no
        /// entry is ever removed here.
        /// </summary>
        private readonly Dictionary<ScottPlotControlViewModelBase, Dictionary<ScottPlot.Color, bool>> _ColorManagementDict = [];
        #endregion

        #region Constructors
        private ColorProvider()
        {
            var availablePalettes = Palette.GetPalettes();
            // First throws InvalidOperationException if no palette carries this name.
            var selectedPalette = availablePalettes.First(x => x.Name.Equals("Microcharts"));
            _ColorPalette = selectedPalette;
        }
        #endregion

        #region Methods

        public static void ResetInstance()
        {
            _Instance = null;
        }
        public ScottPlot.Color GetColor(ScottPlotControlViewModelBase diagramControl)
        {
            if (_ColorManagementDict.TryGetValue(diagramControl, out Dictionary<Color, bool>? colorDict))
            {
                return GetFirstAvailableColor(colorDict);
            }
            // No entry for this diagram yet: start from a fully free palette and take from it.
            var newDigramEntry = GetColors();
            _ColorManagementDict.Add(diagramControl, newDigramEntry);
            return GetFirstAvailableColor(newDigramEntry);

        }
        public void SetNotAvailableColors(ScottPlotControlViewModelBase diagramControl, List<System.Drawing.Color> colors)
        {
            if (!_ColorManagementDict.TryGetValue(diagramControl, out Dictionary<Color, bool>? colorDict))
            {
                _ColorManagementDict.Add(diagramControl, GetColors());
                // Looks the entry up again only to obtain colorDict; the Add above makes this
                // succeed.
                if (!_ColorManagementDict.TryGetValue(diagramControl, out colorDict))
                    return;
            }

            // For example, a passed color with R=255, G=0, B=0 at any alpha marks the palette
            // entry with those channels as used; colors not in the palette are ignored.
            foreach(var color in colorDict.Keys.Where(color => colors.Any(x => x.R == color.R && x.G == color.G && x.B == color.B)))
                colorDict[color] = false;
        }


        public void SetColorToAvailable(ScottPlotControlViewModelBase diagramControl, System.Drawing.Color color)
        {
            if (!_ColorManagementDict.TryGetValue(diagramControl, out Dictionary<Color, bool>? colorDict))
            {
                _ColorManagementDict.Add(diagramControl, GetColors());
                if (!_ColorManagementDict.TryGetValue(diagramControl, out colorDict))
                    return;
            }

            // Frees the matching palette entry again so GetColor can hand it out; a color outside
            // the palette changes nothing.
            foreach (var t in colorDict.Keys)
                if (t.R == color.R && t.G == color.G && t.B == color.B)
                    colorDict[t] = true;
        }
        private Dictionary<ScottPlot.Color, bool> GetColors()
        {
            Dictionary<ScottPlot.Color, bool> resultColors = [];
            // TryAdd collapses repeated palette colors into one entry.
            foreach (var t in _ColorPalette.Colors)
                resultColors.TryAdd(t, true);

            return resultColors;
        }
        private static ScottPlot.Color GetFirstAvailableColor(Dictionary<ScottPlot.Color, bool> inputPalette)
        {
            ScottPlot.Color? possibleColor = null; 

            // Picks the first free entry in dictionary enumeration order.
            foreach (var entry in inputPalette)
            {
                if (!entry.Value) continue;
                possibleColor = entry.Key;
                break;
            }

            if (possibleColor is not null)
            {
                inputPalette[(ScottPlot.Color)possibleColor] = false;
                return (ScottPlot.Color)possibleColor;
            }
            // All colors are taken; the random hue is not recorded, so it may repeat or clash.
            return ScottPlot.Color.RandomHue();

        }

        public static ScottPlot.Color ConvertDrawingToScottPlot(System.Drawing.Color color) => ScottPlot.Color.FromSDColor(color);
        /// <summary>
        /// Alpha is carried over along with the red, green and blue channels.
        /// </summary>
        public static System.Drawing.Color ConvertScottPlotToDrawing(ScottPlot.Color color) => System.Drawing.Color.FromArgb(color.A, color.R, color.G, color.B);

        #endregion
    }
}
