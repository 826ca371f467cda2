/*
 * Gathers the software limits, buffer, retract and stop distance groups into one object. The
 * constructor builds each group once on the same cmc, and the getters return those stored
 * instances. As a result, every group locks on and reaches the device through one shared cmc
 * object.
 */
using System;
using Vallerix.Cmm.Driver.v400.Properties.CNC.SoftwareLimits;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Driver.v400.Properties.CNC.Buffer;
using Vallerix.Cmm.Driver.v400.Properties.CNC.Retract;
using Vallerix.Cmm.Driver.v400.Properties.CNC.StopDistance;

namespace Vallerix.Cmm.Driver.v400.Properties.CNC
{
	class CNC : Property
    {
        private SoftwareLimits.SoftwareLimits _softwarelimits;
        private Vallerix.Cmm.Driver.v400.Properties.CNC.Buffer.Buffer _buffer;
        private Vallerix.Cmm.Driver.v400.Properties.CNC.Retract.Retract _retract;
        private Vallerix.Cmm.Driver.v400.Properties.CNC.StopDistance.StopDistance _stopDistance;

        /// <summary>
        /// All four groups are created here, before any getter runs. The getters return these same
        /// instances and never build new ones, so state held by a group instance is shared by every
        /// caller.
        /// </summary>
        public CNC(Vallerix.Cmm.Driver.Devices.Cmc cmc) :base(cmc)
        {
			_softwarelimits = new SoftwareLimits.SoftwareLimits(cmc);
			_buffer = new Vallerix.Cmm.Driver.v400.Properties.CNC.Buffer.Buffer(cmc);
			_retract = new Vallerix.Cmm.Driver.v400.Properties.CNC.Retract.Retract(cmc);
			_stopDistance = new StopDistance.StopDistance(cmc);
		} 

        public Vallerix.Cmm.Driver.v400.Properties.CNC.Buffer.Buffer Buffer
		{
			get { return _buffer; }
		}
        public SoftwareLimits.SoftwareLimits SoftwareLimits
		{
			get { return _softwarelimits; }
		}
		
        public Vallerix.Cmm.Driver.v400.Properties.CNC.Retract.Retract Retract
		{
			get { return _retract; }
		}
		
        public Vallerix.Cmm.Driver.v400.Properties.CNC.StopDistance.StopDistance StopDistance
		{
			get { return _stopDistance; }
		}
    }
}
