using System.Linq;
using Eto.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics.PropertyPackages;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram.FormsEto
{
    public partial class FormPhaseDiagramEto
    {
        /// <summary>
        /// Fills the selectors: the flowsheet's electrolyte packages (by tag) and its material streams
        /// (by graphic tag), each item holding its object. The first of each is selected.
        /// </summary>
        private void LoadFlowsheet()
        {
            _ddPP.Items.Clear();
            foreach (var pp in Flowsheet.PropertyPackages.Values.OfType<BaseElectrolytePropertyPackage>())
                _ddPP.Items.Add(new ListItem { Text = pp.Tag, Tag = pp });
            _ddStream.Items.Clear();
            foreach (var ms in Flowsheet.SimulationObjects.Values.Where(o => o.GraphicObject.ObjectType == ObjectType.MaterialStream))
                _ddStream.Items.Add(new ListItem { Text = ms.GraphicObject.Tag, Tag = ms });
            if (_ddStream.Items.Count > 0) _ddStream.SelectedIndex = 0;
            if (_ddPP.Items.Count > 0) _ddPP.SelectedIndex = 0;
            else _lblStatus.Text = "No electrolyte property packages found in the flowsheet.";
        }
    }
}
