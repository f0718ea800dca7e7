using System.IO;
using System.Linq;
using Newtonsoft.Json;
using WELNOLIO.Extensions.TEALCAIntegration;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F010TEALCAIntegrationTests
    {
        [Fact]
        public void DialogSavesTheSettingsAndEachSolveRunsLcaThenTea()
        {
            var output = new StringWriter();
            var r = F004LifeCycleAssessmentTests.Example("010-tea-lca-integration.xml", typeof(TEALCAIntegrationExtender).Assembly, output);
            F004LifeCycleAssessmentTests.Errors(0, r);
            var ep = F004LifeCycleAssessmentTests.Extra(r.Flowsheet);

            // The dialog's edits are saved as JSON in the flowsheet.
            var saved = JsonConvert.DeserializeObject<IntegrationSettings>((string)ep["TEALCA_IntegrationSettings"]);
            Assert.True(saved.EnableTEA && saved.EnableLCA);
            Assert.Equal("Product", saved.ProductStreamName);
            Assert.Equal(0.5, saved.ProductSellingPricePerKg);
            Assert.Equal(100, saved.CarbonTaxPerTonneCO2);

            // The solve ran both analyses; product sold at the dialog's price (no material price for n-butane).
            Assert.Equal(2 * 0.5 * 8000 * 3600, (double)ep["TEA_AnnualRevenue_USD"], 3);
            Assert.True((double)ep["TEA_NPV_USD"] > 0 && (double)ep["TEA_IRR"] > 0.1 && (double)ep["TEA_PaybackPeriod_Years"] > 2);
            Assert.True((double)ep["LCA_GWP_Annual"] > 0);

            // LCA runs first, so the first solve's OPEX already holds the carbon cost of the units' GWP.
            double opex = (double)ep["TEA_AnnualOperatingCosts_USD"];
            double carbon = new[] { "P1", "H1" }.Sum(t => (double)F004LifeCycleAssessmentTests.Extra(r.Flowsheet.SimulationObjects[t])["LCA_" + t + "_GWP_kgCO2eq"]) * 8000 * 3600 / 1000 * 100;
            var noTax = WELNOLIO.Extensions.TechnoEconomicAnalysis.TEAApi.Analyze(r.Flowsheet, new TEASettings { ProductSellingPricePerKg = 0.5 });
            Assert.Equal(noTax.AnnualOperatingCostsUSD + carbon, opex, 3);
        }
    }
}
