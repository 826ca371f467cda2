using OxyPlot.Legends;

namespace OxyPlot
{
    /// <summary>
    /// The legend settings that older OxyPlot kept on <see cref="PlotModel"/> (LegendPlacement,
    /// LegendTextColor, LegendBackground, ...) stand in OxyPlot 2 on a <see cref="Legend"/> of
    /// the model: <c>model.Legend().LegendPlacement = ...</c>.
    /// </summary>
    public static class PlotModelLegendExtensions
    {
        /// <summary>
        /// Gets the first legend of the model, adding one when the model has none.
        /// </summary>
        public static Legend Legend(this PlotModel model)
        {
            foreach (var legend in model.Legends)
            {
                if (legend is Legend found)
                {
                    return found;
                }
            }

            var added = new Legend();
            model.Legends.Add(added);
            return added;
        }
    }
}
