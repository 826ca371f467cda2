/*
 * Event data that carries a single MouseTriggerEventKind value, set once in the constructor and
 * read through Code.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public class MouseTriggerEventArgs : EventArgs
    {
        private readonly MouseTriggerEventKind m_code;

        public MouseTriggerEventArgs(MouseTriggerEventKind code)
        {
            m_code = code;
        }

        public MouseTriggerEventKind Code
        {
            get { return m_code; }
        }
    }
}
