/*
 * Blurs and half-masks windows sent behind others and undoes this as they come back, using one
 * process-wide stack of windows in push order. SendToBackground and ClearEffect each run under one
 * lock. A window may be pushed more than once.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Effects;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Services
{
    public class WindowEffectApplicator
    {
        private static readonly Lazy<WindowEffectApplicator> m_instance = new Lazy<WindowEffectApplicator>(() => new WindowEffectApplicator());
        private readonly Stack<Window> m_backgroundWindows;     
        private readonly object m_lock = new object();

        private WindowEffectApplicator()
        {
            m_backgroundWindows = new Stack<Window>();
        }

        public static WindowEffectApplicator Instance
        {
            get
            {
                return m_instance.Value;
            }
        }

        public void SendToBackground(Window window)
        {
            lock (m_lock)
            {
                m_backgroundWindows.Push(window);
                BlurEffect blurEffect = new BlurEffect(){Radius = 4};
                window.Effect = blurEffect;
                // This effect object is already assigned, so the window ends up blurred with
                // radius 3.
                blurEffect.Radius = 3;
                // A white mask at half opacity draws the whole window at half transparency.
                var opacityMask = new SolidColorBrush(Colors.White) { Opacity = 0.5 };
                window.OpacityMask = opacityMask;
            }
        }

        /// <summary>
        /// Pops one entry per call. The popped window has its mask and blur removed unless it is
        /// still on the stack from an earlier push.
        /// </summary>
        public void ClearEffect()
        {
            lock (m_lock)
            {
                // Don't clear the base screen
                if (m_backgroundWindows.Count > 1)
                {
                    Window popped = m_backgroundWindows.Pop();
                    // After pushing A, B, A, the first call pops A but keeps its blur because an
                    // earlier A remains; the next pops and clears B; the third, with one entry
                    // left, pops and clears A. On an empty stack the call does nothing.
                    if (!m_backgroundWindows.Contains(popped))
                    {
                        popped.OpacityMask = null;
                        popped.Effect = null;
                    }
                }            
                else if (m_backgroundWindows.Count == 1)
                {
                    Window window = m_backgroundWindows.Pop();
                    window.OpacityMask = null;
                    window.Effect = null;
                }
            }
        }
    }
}
