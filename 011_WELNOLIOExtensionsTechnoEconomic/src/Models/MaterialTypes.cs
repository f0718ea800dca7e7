namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.Models
{
    /// <summary>
    /// Values of MaterialStreamMap.MaterialType as the cost calculation reads them: 0 raw
    /// material, 1 product (the values MapStreams writes).
    /// </summary>
    public static class MaterialUsageType
    {
        public const int Raw = 0;
        public const int Product = 1;
    }

    /// <summary>
    /// The same MaterialStreamMap.MaterialType values under the names the API uses.
    /// </summary>
    public static class MatStreamType
    {
        public const int RawMaterial = MaterialUsageType.Raw;
        public const int Product = MaterialUsageType.Product;
    }
}
