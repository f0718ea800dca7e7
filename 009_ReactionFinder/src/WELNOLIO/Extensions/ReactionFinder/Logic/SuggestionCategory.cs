/*
 * Groups suggestions; ReactionFinderControl lists tree categories in this declaration order and
 * gives each a display label.
 */
using WELNOLIO.Extensions.ReactionFinder.KnowledgeBase;
using WELNOLIO.Extensions.ReactionFinder.Library;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Extensions.ReactionFinder.Logic
{
    public enum SuggestionCategory
    {
        Combustion,
        Kinetic,
        Catalytic,
        AcidBase,
        Precipitation,
        Library
    }
}
