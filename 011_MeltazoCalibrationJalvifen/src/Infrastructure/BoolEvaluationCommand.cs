/*
 * Combines registered boolean predicates into one check that is true only when every predicate
 * returns true, stopping at the first false; with nothing registered it returns true.
 */
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public class BoolEvaluationCommand
    {
        List<Func<bool>> m_evaluators;

        public BoolEvaluationCommand()
        {
            m_evaluators = new List<Func<bool>>();
        }

        public void Register(Func<bool> function)
        {
            // Delegate equality compares target and method, so registering the same method on the
            // same object a second time is ignored.
            if (!m_evaluators.Contains(function))
            {
                m_evaluators.Add(function);
            }
        }

        public bool Evaluate()
        {
            foreach (Func<bool> functionEval in m_evaluators)
            {
                if (functionEval() == false)
                {
                    return false;
                }
            }

            // All the registered functions returned true.
            return true;
        }
    }
}
