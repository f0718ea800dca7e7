/*
 * Defines the two alternative yield methods, Slate and Kinetic.
 */
namespace WELNOLIO.UnitOperations.Refining.FCC
{
    public enum FCCYieldMethod
    {
        /// <summary>
        /// As the first member (value 0), Slate is the default value.
        /// </summary>
        Slate,
        Kinetic
    }
}
