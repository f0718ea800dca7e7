// Stand-in for Eto.OxyPlot (not served): an Eto control that holds an OxyPlot PlotModel and redraws
// when the model changes. Like every Eto control it needs an Eto platform to be created.
using OxyPlot;

namespace Eto.OxyPlot
{
    public class Plot : Eto.Forms.Drawable
    {
        private PlotModel model;

        public PlotModel Model
        {
            get { return model; }
            set { model = value; Invalidate(); }
        }
    }
}
