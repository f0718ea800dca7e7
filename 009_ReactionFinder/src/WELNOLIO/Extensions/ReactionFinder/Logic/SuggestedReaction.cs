using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.ReactionFinder.Logic
{
    /// <summary>A reaction the finder proposes for the flowsheet's compounds, with its category.</summary>
    public class SuggestedReaction
    {
        public SuggestionCategory Category { get; }
        public IReaction Reaction { get; }

        public SuggestedReaction(SuggestionCategory category, IReaction reaction)
        {
            Category = category;
            Reaction = reaction;
        }

        public override string ToString()
        {
            return Reaction.Name + ": " + ReactionFactory.BuildEquationString(Reaction);
        }
    }
}
