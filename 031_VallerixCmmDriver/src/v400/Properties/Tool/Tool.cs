/*
 * Root of the tool parameters, combining the positioning, point-measurement, scan and optical
 * parameter groups. The constructor creates each group once with the same Cmc, and the getters
 * hand out those stored instances.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool
{
    internal class Tool: Property
    {
        private GoToPar.GoToPar _gotopar;
        private PtMeasPar.PtMeasPar _ptmeaspar;
        private ScanPar.ScanPar _scanpar;
        private OpticalPar.OpticalPar _opticalpar;

        /// <summary>
        /// Passing the one cmc to every group means the GoToPar, PtMeasPar and ScanPar values all
        /// read and write the same device object and share a single lock.
        /// </summary>
        public Tool(Vallerix.Cmm.Driver.Devices.Cmc cmc): base(cmc)
        {
            _gotopar = new GoToPar.GoToPar(cmc);
            _ptmeaspar = new PtMeasPar.PtMeasPar(cmc);
            _scanpar = new ScanPar.ScanPar(cmc);
            _opticalpar = new OpticalPar.OpticalPar(cmc);
        }

        public GoToPar.GoToPar GoToPar
        {
            get
            {
                return _gotopar;
            }
        }

        public PtMeasPar.PtMeasPar PtMeasPar
        {
            get
            {
                return _ptmeaspar;
            }
        }

        public ScanPar.ScanPar ScanPar
        {
            get
            {
                return _scanpar;
            }
        }

        public OpticalPar.OpticalPar OpticalPar
        {
            get
            {
                return _opticalpar;
            }
        }
    }
}
