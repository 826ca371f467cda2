/*
 * Holds one user step of an XM-60 axis sign detection test: a forward/outward move pair plus a
 * completion state. Views get updates through ViewModelBase's RaisePropertyChanged, sent only for
 * direction flips and completion changes; the outward direction is fixed at construction.
 */
namespace Meltazo.Calibration.Jalvifen.Views.XM60
{
    using System;
    using Meltazo.Calibration.Jalvifen.Infrastructure;

    /// <summary>
    /// Class representing a user instruction during an XM-60 axis sign detection test
    /// </summary>
    public class Instruction : ViewModelBase
    {
        public Instruction(bool isForwardMove, bool isOutwardMove)
        {
            m_isForwardMove = isForwardMove;
            m_isOutwardMove = isOutwardMove;
            m_isFlipped = false;
        }

        /// <summary>
        /// The empty default handler lets the event be raised without a null check.
        /// </summary>
        public event EventHandler CouldNotCompleteEvent = (a, b) => { };

        /// <summary>
        /// Each call inverts the forward direction, so two calls restore the constructed value.
        /// </summary>
        public void Flip()
        {
            m_isFlipped = !m_isFlipped;
            m_isForwardMove = !m_isForwardMove;
            RaisePropertyChanged("IsForwardMove");
        }

        public string Text { get; set; }

        public SignDetectionState Complete 
        { 
            get
            {
                return m_complete;
            }
            set
            {
                m_complete = value;
                RaisePropertyChanged("Complete");
            }
        }

        public bool IsOutwardMove
        {
            get
            {
                return m_isOutwardMove;
            }
        }

        public bool IsForwardMove 
        {
            get
            {
                return m_isForwardMove;
            }
        }

        private bool m_isForwardMove;
        private bool m_isFlipped;
        private bool m_isOutwardMove;
        private SignDetectionState m_complete;
    }
}
