/*
 * Holds either the instrument-defaults choice or three resistance strings for the air sensor
 * calibration.
 */
namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    public class CalibrationConfig
    {
        public bool UseDefaults { get; set; }

        public string RAt4 { get; set; }

        public string RAt25 { get; set; }

        public string RAt45 { get; set; }
    }
}
