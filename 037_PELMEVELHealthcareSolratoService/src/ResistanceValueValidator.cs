/*
 * Checks that text typed for one of three calibration resistances parses as a number within a
 * fixed inclusive range for that resistance. EditDialog calls ValidateInput on every text change
 * and before accepting a value. It also uses GetMin and GetMax to build its error message, so the
 * limits shown to the user and the limits enforced come from the same constants.
 */
using System;
using System.Globalization;

namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    public class ResistanceValueValidator
    {
        private const double R4Min = 7618;
        private const double R4Max = 8417;
        private const double R25Min = 2872;
        private const double R25Max = 3135;
        private const double R45Min = 1260;
        private const double R45Max = 1363;
    
        public static bool ValidateInput(Resistance resistance, string value)
        {
            double realValue;
            // Invariant culture with NumberStyles.Float accepts "3000.5" and "3e3" but rejects
            // "3000,5", empty text and null.
            if (!Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out realValue))
                return false;
            // Both bounds are inclusive: for R25, 2872 and 3135 pass while 3135.01 fails.
            return (realValue >= GetMin(resistance) && realValue <= GetMax(resistance));
        }

        public static double GetMin(Resistance resistance)
        {
            switch (resistance)
            {
                case Resistance.R4: return R4Min;
                case Resistance.R25: return R25Min;
                case Resistance.R45: return R45Min;
                default:
                    // Values outside the three enum members are rejected rather than given a
                    // range.
                    throw new ArgumentOutOfRangeException("resistance");
            }
        }

        public static double GetMax(Resistance resistance)
        {
            switch (resistance)
            {
                case Resistance.R4: return R4Max;
                case Resistance.R25: return R25Max;
                case Resistance.R45: return R45Max;
                default:
                    throw new ArgumentOutOfRangeException("resistance");
            }
        }
    }
}
