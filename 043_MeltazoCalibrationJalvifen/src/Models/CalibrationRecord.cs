/*
 * Stores a calibration certificate's number, date and issuing organization; the parameterless
 * constructor lets EF build instances, while the other copies from a CalibrationInfo, storing its
 * Organization as CalibrationOrg.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class CalibrationRecord : Identifiable
    {
        public CalibrationRecord() { }

        public CalibrationRecord( CalibrationInfo info )
        {
            Guard.ArgumentNotNull( info , "info" );

            CertificateNumber = info.CertificateNumber;
            CalibrationDate = info.CalibrationDate;
            CalibrationOrg = info.Organization;
        }

        public string CertificateNumber { get; set; }

        public DateTime CalibrationDate { get; set; }

        public string CalibrationOrg { get; set; }
    }
}
