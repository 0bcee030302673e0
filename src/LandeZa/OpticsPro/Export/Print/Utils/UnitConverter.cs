/*
 * Converts lengths between WPF device-independent units and physical or typographic units, with
 * every conversion going through inches at 96 units per inch. Each public method passes NaN and
 * infinities through unchanged. Otherwise it dispatches on the unit to one private scaling helper,
 * and it returns 0 for a unit it has no case for.
 */
namespace LandeZa.OpticsPro.Export.Print.Utils
{
    #region Using Directives

    using LandeZa.OpticsPro.Export.Print.ViewModels;

    #endregion // Using Directives

    internal class UnitConverter
    {
        #region Constants

        /// <summary>
        /// One device-independent unit is 1/96 inch; the other constants give how many of each unit
        /// make one inch.
        /// </summary>
        private const double DeviceIndependentUnitsPerInch = 96.0;
        private const double CentimetresPerInch = 2.54;
        private const double MillimetresPerInch = 25.4;
        private const double PicasPerInch = 6;
        private const double PointsPerInch = 72;

        #endregion

        #region Methods

        /// <summary>
        /// Example: 16 units to points is 16 * 72 / 96 = 12, and 96 units to centimetres is 96 *
        /// 2.54 / 96 = 2.54.
        /// </summary>
        public static double ConvertFromDiu(double value, MeasurementUnit unit)
        {
            if (double.IsNaN(value) || double.IsInfinity(value))
            {
                return value;
            }

            switch (unit)
            {
                case MeasurementUnit.Centimeters:
                    return FromDiuToCentimeters(value);
                case MeasurementUnit.Inches:
                    return FromDiuToInches(value);
                case MeasurementUnit.Millimeters:
                    return FromDiuToMillimeters(value);
                case MeasurementUnit.Picas:
                    return FromDiuToPicas(value);
                case MeasurementUnit.Points:
                    return FromDiuToPoints(value);
            }

            // Reached for any unit outside the five cases, so an unrecognized unit yields 0, not
            // the input.
            return 0;
        }

        /// <summary>
        /// Inverse of ConvertFromDiu: 12 points become 12 * 96 / 72 = 16 units, and 6 picas become
        /// 6 * 96 / 6 = 96 units, one inch.
        /// </summary>
        public static double ConvertToDiu(double value, MeasurementUnit unit)
        {
            if (double.IsNaN(value) || double.IsInfinity(value))
            {
                return value;
            }

            switch (unit)
            {
                case MeasurementUnit.Centimeters:
                    return FromCentimetersToDiu(value);
                case MeasurementUnit.Inches:
                    return FromInchesToDiu(value);
                case MeasurementUnit.Millimeters:
                    return FromMillimetersToDiu(value);
                case MeasurementUnit.Picas:
                    return FromPicasToDiu(value);
                case MeasurementUnit.Points:
                    return FromPointsToDiu(value);
            }

            return 0;
        }

        private static double FromDiuToCentimeters(double value)
        {
            return value * CentimetresPerInch / DeviceIndependentUnitsPerInch;
        }

        private static double FromDiuToMillimeters(double value)
        {
            return value * MillimetresPerInch / DeviceIndependentUnitsPerInch;
        }

        private static double FromDiuToInches(double value)
        {
            return value / DeviceIndependentUnitsPerInch;
        }

        /// <summary>
        /// Six picas make an inch, so 96 units give 6 picas and 16 units give 1.
        /// </summary>
        private static double FromDiuToPicas(double value)
        {
            return value * PicasPerInch / DeviceIndependentUnitsPerInch;
        }

        private static double FromDiuToPoints(double value)
        {
            return value * PointsPerInch / DeviceIndependentUnitsPerInch;
        }

        private static double FromCentimetersToDiu(double value)
        {
            return value * DeviceIndependentUnitsPerInch / CentimetresPerInch;
        }

        private static double FromInchesToDiu(double value)
        {
            return value * DeviceIndependentUnitsPerInch;
        }

        private static double FromMillimetersToDiu(double value)
        {
            // Example: 10 millimetres give 10 * 96 / 25.4, about 37.8 units.
            return value * DeviceIndependentUnitsPerInch / MillimetresPerInch;
        }

        private static double FromPicasToDiu(double value)
        {
            return value * DeviceIndependentUnitsPerInch / PicasPerInch;
        }

        private static double FromPointsToDiu(double value)
        {
            return value * DeviceIndependentUnitsPerInch / PointsPerInch;
        }

        #endregion // Methods
    }
}
