// Stand-in for OxyPlot.WindowsForms (not served): a Windows Forms control showing a PlotModel, drawn
// with System.Drawing on each paint (the model is updated first when InvalidatePlot(true) asked for it).
using System.Windows.Forms;

namespace OxyPlot.WindowsForms
{
    public class PlotView : Control
    {
        private PlotModel model;
        private bool updateData = true;

        public PlotView()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
        }

        public PlotModel Model
        {
            get { return model; }
            set { model = value; InvalidatePlot(true); }
        }

        public void InvalidatePlot(bool updateData)
        {
            this.updateData |= updateData;
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.Clear(BackColor);
            if (model == null || Width <= 0 || Height <= 0) return;
            ((IPlotModel)model).Update(updateData);
            updateData = false;
            ((IPlotModel)model).Render(new GraphicsRenderContext(e.Graphics), Width, Height);
        }
    }
}
