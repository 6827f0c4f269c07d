// Stand-in for ArcObjects ESRI.ArcGIS.Display (colours and the symbol types 002 names), see README.md.
using System;

namespace ESRI.ArcGIS.Display
{
    public interface IColor
    {
        /// <summary>The colour as a Windows COLORREF: Red + Green * 256 + Blue * 65536.</summary>
        int RGB { get; set; }
    }

    public interface IRgbColor : IColor
    {
        int Red { get; set; }
        int Green { get; set; }
        int Blue { get; set; }
    }

    /// <summary>The coclass name, used as a return type.</summary>
    public interface RgbColor : IRgbColor
    {
    }

    public class RgbColorClass : RgbColor
    {
        private int red, green, blue;

        public int Red { get { return red; } set { red = Component(value, "Red"); } }
        public int Green { get { return green; } set { green = Component(value, "Green"); } }
        public int Blue { get { return blue; } set { blue = Component(value, "Blue"); } }

        public int RGB
        {
            get { return red | (green << 8) | (blue << 16); }
            set
            {
                if ((value & ~0xFFFFFF) != 0)
                    throw new ArgumentOutOfRangeException("RGB", value, "An RGB value holds three bytes.");
                red = value & 0xFF;
                green = (value >> 8) & 0xFF;
                blue = (value >> 16) & 0xFF;
            }
        }

        private static int Component(int value, string name)
        {
            if (value < 0 || value > 255)
                throw new ArgumentOutOfRangeException(name, value, "A colour component lies between 0 and 255.");
            return value;
        }
    }

    // Named only in 002 signatures.
    public interface IScreenDisplay { }
    public interface ISymbol { }
    public interface ISimpleFillSymbol { }
    public interface ISimpleLineSymbol { }
    public interface ISimpleMarkerSymbol { }

    public enum esriSimpleFillStyle
    {
        esriSFSDiagonalCross = 7
    }

    public enum esriSimpleLineStyle
    {
        esriSLSSolid = 0
    }

    /// <summary>
    /// This enum has no members in this stub, unlike ArcObjects, which lists marker styles such as
    /// esriSMSCircle and esriSMSSquare.
    /// </summary>
    public enum esriSimpleMarkerStyle
    {
    }
}
