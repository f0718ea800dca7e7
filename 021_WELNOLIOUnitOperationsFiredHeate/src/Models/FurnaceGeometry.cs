/*
 * Holds the furnace geometry and operating choices with their defaults, plus derived diameters and
 * areas read by the section models. Each class saves and loads itself by passing itself to
 * XMLSerializer. FiredHeaterConfiguration nests the four section objects so they are kept with it.
 * Lengths are in metres, temperatures in kelvin and pressures in pascals, matching how the models
 * use them.
 */
using System;
using WELNOLIO.Interfaces;
using WELNOLIO.UnitOperations.FiredHeater.Enums;
using XMLSerializer;

namespace WELNOLIO.UnitOperations.FiredHeater.Models
{
    /// <summary>
    /// Radiant box dimensions and tube layout.
    /// </summary>
    public class RadiantSectionGeometry : ICustomXMLSerialization
    {
        public double Length { get; set; } = 10.0;
        public double Width { get; set; } = 3.0;
        public double Height { get; set; } = 8.0;
        public double TubeOuterDiameter { get; set; } = 0.1143;
        public double TubeWallThickness { get; set; } = 0.00818;
        public double TubeEffectiveLength { get; set; } = 10.0;
        public int NumberOfTubes { get; set; } = 48;
        public int NumberOfPasses { get; set; } = 2;
        public double TubePitch { get; set; } = 0.2032;
        public double TubeToWallDistance { get; set; } = 0.1524;
        public double TubeThermalConductivity { get; set; } = 35.0;
        public double TubeEmissivity { get; set; } = 0.9;
        public double RefractoryEmissivity { get; set; } = 0.75;
        public double RefractoryThickness { get; set; } = 0.225;
        public double RefractoryConductivity { get; set; } = 1.0;

        /// <summary>
        /// At defaults: 0.1143 − 2 × 0.00818 = 0.09794 m.
        /// </summary>
        public double TubeInnerDiameter => TubeOuterDiameter - 2 * TubeWallThickness;

        /// <summary>
        /// Outer surface of all tubes: 48 × π × 0.1143 × 10 ≈ 172.4 m² at defaults.
        /// </summary>
        public double TotalTubeSurfaceArea => NumberOfTubes * Math.PI * TubeOuterDiameter * TubeEffectiveLength;

        /// <summary>
        /// Projected plane of the tube row, OD × length per tube: 54.86 m² at defaults.
        /// </summary>
        public double TubePlaneArea => NumberOfTubes * TubeOuterDiameter * TubeEffectiveLength;

        /// <summary>
        /// Four walls plus one L × W face, less the tube plane. The defaults give 208 + 30 − 54.86
        /// ≈ 183.1 m².
        /// </summary>
        public double RefractoryArea => 2 * (Length * Height + Width * Height) + Length * Width - TubePlaneArea;

        /// <summary>
        /// Depends only on D/p and is pinned to 0 and 1 at the ends. The default D/p of 0.5625
        /// gives about 0.72.
        /// </summary>
        public double AlphaFactor
        {
            get
            {
                double D = TubeOuterDiameter;
                double p = TubePitch;
                double ratio = D / p;
                if (ratio <= 0) return 0;
                if (ratio >= 1) return 1;
                return 1.0 - Math.Sqrt(1.0 - ratio * ratio) + ratio * Math.Acos(ratio);
            }
        }

        /// <summary>
        /// Serialization is handed to XMLSerializer with this object. LoadData returns that call's
        /// result.
        /// </summary>
        public System.Collections.Generic.List<System.Xml.Linq.XElement> SaveData()
        {
            return XMLSerializer.XMLSerializer.Serialize(this, false);
        }

        public bool LoadData(System.Collections.Generic.List<System.Xml.Linq.XElement> data)
        {
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }
    }

    /// <summary>
    /// Convection bank layout, fin data and duct size. DuctWidth sets the free flow area in both
    /// the convection and draft models.
    /// </summary>
    public class ConvectionSectionGeometry : ICustomXMLSerialization
    {
        public double TubeOuterDiameter { get; set; } = 0.1143;
        public double TubeWallThickness { get; set; } = 0.00818;
        public double TubeEffectiveLength { get; set; } = 10.0;
        public int NumberOfTubes { get; set; } = 36;
        public int NumberOfRows { get; set; } = 6;
        public int NumberOfPasses { get; set; } = 2;
        public double TransversePitch { get; set; } = 0.2032;
        public double LongitudinalPitch { get; set; } = 0.1778;
        public double TubeThermalConductivity { get; set; } = 35.0;
        public TubeArrangement Arrangement { get; set; } = TubeArrangement.Staggered;

        public FinType FinType { get; set; } = FinType.Bare;
        public double FinHeight { get; set; } = 0.025;
        public double FinThickness { get; set; } = 0.001;
        public double FinDensity { get; set; } = 236;
        public double FinThermalConductivity { get; set; } = 35.0;

        public double TubeInnerDiameter => TubeOuterDiameter - 2 * TubeWallThickness;

        /// <summary>
        /// Integer division, so 37 tubes in 6 rows gives 6 per row, and zero rows throws
        /// DivideByZeroException.
        /// </summary>
        public int TubesPerRow => NumberOfTubes / NumberOfRows;

        public double BareTubeSurfaceArea => NumberOfTubes * Math.PI * TubeOuterDiameter * TubeEffectiveLength;

        public double EffectiveSurfaceArea
        {
            get
            {
                if (FinType == FinType.Bare) return BareTubeSurfaceArea;

                // Each fin adds both faces of an annulus from the tube OD to the fin tip.
                // FinDensity is fins per metre, so the defaults give 2360 fins per tube, and the
                // bare area shrinks by the 236 × 0.001 = 0.236 share under the fin roots. A finned
                // bank with otherwise default values comes to about 36 × (2.743 + 2360 × 0.02188)
                // ≈ 1958 m².
                double Do = TubeOuterDiameter + 2 * FinHeight;
                double Af = Math.PI / 2 * (Do * Do - TubeOuterDiameter * TubeOuterDiameter);
                double nFinsPerTube = FinDensity * TubeEffectiveLength;
                double Ab = Math.PI * TubeOuterDiameter * TubeEffectiveLength * (1 - FinDensity * FinThickness);
                double Aeff_total = NumberOfTubes * (Ab + nFinsPerTube * Af);
                return Aeff_total;
            }
        }

        public double DuctWidth { get; set; } = 3.0;
        public double DuctHeight { get; set; } = 1.5;

        public System.Collections.Generic.List<System.Xml.Linq.XElement> SaveData()
        {
            return XMLSerializer.XMLSerializer.Serialize(this, false);
        }

        public bool LoadData(System.Collections.Generic.List<System.Xml.Linq.XElement> data)
        {
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }
    }

    /// <summary>
    /// Shield rows. Setting Enabled to false makes CalculateShield pass the gas through unchanged,
    /// and RadiantFraction scales its radiant exchange. The default TubeSurfaceArea is 12 × π ×
    /// 0.1143 × 10 ≈ 43.09 m².
    /// </summary>
    public class ShieldSectionGeometry : ICustomXMLSerialization
    {
        public bool Enabled { get; set; } = true;
        public int NumberOfRows { get; set; } = 2;
        public int NumberOfTubes { get; set; } = 12;
        public double TubeOuterDiameter { get; set; } = 0.1143;
        public double TubeEffectiveLength { get; set; } = 10.0;
        public double RadiantFraction { get; set; } = 0.1;

        public double TubeSurfaceArea => NumberOfTubes * Math.PI * TubeOuterDiameter * TubeEffectiveLength;

        public System.Collections.Generic.List<System.Xml.Linq.XElement> SaveData()
        {
            return XMLSerializer.XMLSerializer.Serialize(this, false);
        }

        public bool LoadData(System.Collections.Generic.List<System.Xml.Linq.XElement> data)
        {
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }
    }

    /// <summary>
    /// AmbientTemperature and AmbientPressure set the outside air density and the reference
    /// temperature for stack loss in the draft model.
    /// </summary>
    public class StackGeometry : ICustomXMLSerialization
    {
        public double Height { get; set; } = 30.0;
        public double InnerDiameter { get; set; } = 1.5;
        public double AmbientTemperature { get; set; } = 300.15;
        public double AmbientPressure { get; set; } = 101325.0;
        public double AmbientRelativeHumidity { get; set; } = 0.6;

        public System.Collections.Generic.List<System.Xml.Linq.XElement> SaveData()
        {
            return XMLSerializer.XMLSerializer.Serialize(this, false);
        }

        public bool LoadData(System.Collections.Generic.List<System.Xml.Linq.XElement> data)
        {
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }
    }

    /// <summary>
    /// Top-level settings. ExcessAir is a fraction, 0.15 for 15%. The four section objects are
    /// created with their own defaults, so a new configuration is complete without further setup.
    /// </summary>
    public class FiredHeaterConfiguration : ICustomXMLSerialization
    {
        public DraftType DraftType { get; set; } = DraftType.Induced;
        public FurnaceType FurnaceType { get; set; } = FurnaceType.BoxVertical;
        public double ExcessAir { get; set; } = 0.15;
        public double WallHeatLossFraction { get; set; } = 0.02;
        public FurnaceSpecMode SpecMode { get; set; } = FurnaceSpecMode.Duty;

        public RadiantSectionGeometry RadiantSection { get; set; } = new RadiantSectionGeometry();
        public ConvectionSectionGeometry ConvectionSection { get; set; } = new ConvectionSectionGeometry();
        public ShieldSectionGeometry ShieldSection { get; set; } = new ShieldSectionGeometry();
        public StackGeometry Stack { get; set; } = new StackGeometry();

        public System.Collections.Generic.List<System.Xml.Linq.XElement> SaveData()
        {
            return XMLSerializer.XMLSerializer.Serialize(this, false);
        }

        public bool LoadData(System.Collections.Generic.List<System.Xml.Linq.XElement> data)
        {
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }
    }
}
