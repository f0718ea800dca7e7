using System;
using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses;
using WELNOLIO.UnitOperations.UnitOperations;

namespace WELNOLIO.Extensions.MarkdownReports
{
    public partial class MarkdownReportsExtension : IUnitOperationExtension
    {
        /// <summary>
        /// Generates a Markdown report for the given column using the given units of measure.
        /// </summary>
        /// <param name="col">The column unit operation object.</param>
        /// <param name="su">The units of measure used in the report.</param>
        /// <returns>Markdown text containing the report.</returns>
        private string ColumnReport(dynamic col, IUnitsOfMeasure su)
        {
            // Any exception, including run-time binding errors from the dynamic call, becomes a
            // Markdown note instead of propagating.
            try
            {
                return ColumnReportCore(col, su);
            }
            catch (Exception ex)
            {
                // col must be a UnitOpBaseClass; otherwise this cast throws out of the catch
                // block.
                return $"# Column: {((UnitOpBaseClass)col).GraphicObject.Tag}\n\n> **Report generation error:** {ex.Message}\n";
            }
        }
    }
}
