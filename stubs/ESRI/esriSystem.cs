// Stand-in for ArcObjects ESRI.ArcGIS.esriSystem (UID, IClone, units, extensions), see README.md.
namespace ESRI.ArcGIS.esriSystem
{
    /// <summary>A unique identifier: a ProgID or a {GUID} string.</summary>
    public class UID
    {
        public object Value { get; set; }
    }

    public interface IClone
    {
        IClone Clone();
    }

    /// <summary>An extension of the application; ArcMap calls Startup with the application.</summary>
    public interface IExtension
    {
        string Name { get; }
        void Startup(ref object initializationData);
        void Shutdown();
    }

    public enum esriUnits
    {
        esriUnknownUnits = 0,
        esriInches = 1,
        esriPoints = 2,
        esriFeet = 3,
        esriYards = 4,
        esriMiles = 5,
        esriNauticalMiles = 6,
        esriMillimeters = 7,
        esriCentimeters = 8,
        esriMeters = 9,
        esriKilometers = 10,
        esriDecimalDegrees = 11,
        esriDecimeters = 12
    }

    /// <summary>Named only in a 002 signature (ApUtilsGen.IsLicensed).</summary>
    public enum esriProductCode
    {
    }
}
