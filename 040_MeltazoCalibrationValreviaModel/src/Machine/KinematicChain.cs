/*
 * Defines a node for a tree of machine axes, plus an empty chain type. Each node holds its axis, a
 * parent link, child links and per-node values such as degrees of freedom, height and node type.
 * Setting ParentLink does not add the node to the parent's ChildrenLinks.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Constants;

namespace Meltazo.Calibration.Valrevia.Model.Machine
{
    [ExcludeFromCodeCoverage]
    public class KinematicChainElement
    {
        #region Constructor
        public KinematicChainElement( IMachineAxis axis ) {
            Axis = axis;
            // Only the axis and an empty child list are set here, and the other properties keep
            // their default values until assigned.
            ChildrenLinks = new List<KinematicChainElement>();
        }
        #endregion

        #region Public properties
        public IMachineAxis Axis { get; set; }

        public IList<KinematicChainElement> ChildrenLinks { get; set; }

        public int DegreesOfFreedom { get; set; }

        public bool Flag { get; set; }

        public int NodeHeight { get; set; }

        public KinematicChainElementType NodeType { get; set; }

        public KinematicChainElement ParentLink { get; set; }
        #endregion
    }

    [ExcludeFromCodeCoverage]
    public class KinematicChain
    {
    }
}
