/*
 * Registers the Extended UNIQUAC parameter fitter with the host as an environment-level extender
 * collection in the Other category. The collection is built once, in the constructor, and holds a
 * single fitter handler.
 */
using System.Collections.Generic;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.ExUNIQUACFit
{
    public class ExUNIQUACFitCollectionHandler : IExtenderCollection
    {
        public string ID => "B2A5F0C2-4E11-4F85-93AD-1A7A4F3B5E01";

        public string Description => "Parameter fitting tool for Extended UNIQUAC";

        public string DisplayText => "ExUNIQUAC Parameter Fitter";

        public ExtenderCategory Category => ExtenderCategory.Other;

        public ExtenderLevel Level => ExtenderLevel.Environment;

        public List<IExtender> Collection { get; }

        public ExUNIQUACFitCollectionHandler()
        {
            Collection = new List<IExtender>
            {
                new ExUNIQUACFitHandler()
            };
        }
    }
}
