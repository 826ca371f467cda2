/*
 * Finds an integer input at which a subclass's measured CalculateValue is close to zero, meaning
 * its absolute value is at most ConvergenceRange. FindRoot first evaluates InputToFunction and
 * brackets a sign change between a negative-output end and a positive-output end. It then
 * repeatedly interpolates inside the bracket until it converges or MaximumIterations is reached,
 * and returns the last input tried. The first call on an instance probes both boundaries to learn
 * which way the function slopes, and may swap MinBoundary and MaxBoundary for good. Later calls
 * probe only one end. ConvergenceRange is 0 until set, so only an exact zero output converges.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;
using System.Globalization;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// Perform the LaserTune style root finding procedure.
    /// </summary>
    public abstract class RootFindingProcedure
    {
        /// <summary>
        /// Not read by this class; subclasses use it, for example to derive ConvergenceRange.
        /// </summary>
        private double m_noisePkToPkStdDevRatio = 6;

        /// <summary>
        /// Set only after a direction probe succeeds and never reset, so it changes how later
        /// FindRoot calls bracket.
        /// </summary>
        private bool m_functionDirectionDetermined;

        private double m_convergenceRange;

        /// <summary>
        /// The ratio of the peak-to-peak of the noise to standard deviation.
        /// </summary>
        public double NoisePeakToPeakStandardDeviationRatio
        {
            get
            {
                return m_noisePkToPkStdDevRatio;
            }
            set
            {
                m_noisePkToPkStdDevRatio = value;
            }
        }

        /// <summary>
        /// The maximum number of iterations to perform to find the root.
        /// </summary>
        public int MaximumIterations { get; set; }

        /// <summary>
        /// The input to the function to calculate the value of.
        /// </summary>
        public int InputToFunction { get; set; }

        /// <summary>
        /// The minimum boundary to use when determining the root of the function.
        /// </summary>
        public int MinBoundary { get; set; }

        /// <summary>
        /// The maximum boundary to use when determining the root of the function.
        /// </summary>
        public int MaxBoundary { get; set; }

        /// <summary>
        /// The value of the function.
        /// </summary>
        public double OutputFromFunction { get; set; }

        /// <summary>
        /// Output measured at WorkingMinBoundary; once bracketed it is the negative side.
        /// </summary>
        private double MinOutput { get; set; }

        /// <summary>
        /// Output measured at WorkingMaxBoundary; once bracketed it is the non-negative side.
        /// </summary>
        private double MaxOutput { get; set; }

        /// <summary>
        /// Working bounds need not be numerically ordered; after a swap the minimum can be the
        /// larger number.
        /// </summary>
        private int WorkingMinBoundary { get; set; }

        private int WorkingMaxBoundary { get; set; }

        /// <summary>
        /// Reset at the start of each FindRoot and shown in the trace output.
        /// </summary>
        private int IterationsPerformed { get; set; }

        /// <summary>
        /// Performs the calculation required to calculate the value of the function.
        /// </summary>
        /// <param name="input">The input to the function.</param>
        /// <returns>The output from the function.</returns>
        public abstract Task<double> CalculateValue(int input, CancellationToken token);

        /// <summary>
        /// Gets or sets the required convergence range.
        /// </summary>
        public double ConvergenceRange
        {
            get
            {
                return m_convergenceRange;
            }

            // Every change is traced, so the trace shows which tolerance a search used.
            set
            {
                m_convergenceRange = value;
                Trace.WriteLine("Convergence range set to " + m_convergenceRange.ToString(CultureInfo.CurrentCulture));
            }
        }

        /// <summary>
        /// Finds the root of a function.
        /// </summary>
        public virtual async Task<int> FindRoot(CancellationToken token)
        {
            // Bracketing also evaluates the current input, which may already be within range, in
            // which case no iterations run.
            IterationsPerformed = 0;
            await DetermineBracketingInterval(token).ConfigureAwaitWithDefault();

            if (IsWithinAcceptableRange() == false)
            {
                // Stops at MaximumIterations without throwing, even if the output has not
                // converged.
                while ((IterationsPerformed < MaximumIterations) && (IsWithinAcceptableRange() == false))
                {
                    IterationsPerformed++;

                    await EstimateRoot(token).ConfigureAwaitWithDefault();
                }
            }

            // Last input evaluated: the converged one, or the latest estimate when iterations ran
            // out.
            return InputToFunction;
        }

        /// <summary>
        /// Checks if the value of the function calculated is within an acceptable range.
        /// </summary>
        /// <returns>True if result is within acceptable range; otherwise false.</returns>
        public bool IsWithinAcceptableRange()
        {
            // Example: ConvergenceRange 0.5 with output -0.3 gives true; output 0.6 gives false.
            return Math.Abs(OutputFromFunction) <= ConvergenceRange;
        }

        private async Task DetermineBracketingInterval(CancellationToken token)
        {
            OutputFromFunction = await CalculateValue(InputToFunction, token).ConfigureAwaitWithDefault();
            if (IsWithinAcceptableRange() == false)
            {
                // The first search on an instance probes both boundaries; later ones probe only
                // the end opposite the current output's sign.
                if (m_functionDirectionDetermined == false)
                {
                    await DetermineFunctionDirection(token).ConfigureAwaitWithDefault();
                }
                else if (OutputFromFunction > 0)
                {
                    // A positive output makes the current input the positive end; the MinBoundary
                    // output must then be negative.
                    WorkingMaxBoundary = InputToFunction;
                    MaxOutput = OutputFromFunction;

                    WorkingMinBoundary = MinBoundary;
                    MinOutput = await CalculateValue(WorkingMinBoundary, token).ConfigureAwaitWithDefault();
                    if (MinOutput >= 0)
                    {
                        throw new RootNotWithinBracketingIntervalException();
                    }
                }
                else
                {
                    // A zero or negative output makes the current input the negative end;
                    // MaxBoundary must not be negative.
                    WorkingMinBoundary = InputToFunction;
                    MinOutput = OutputFromFunction;

                    WorkingMaxBoundary = MaxBoundary;
                    MaxOutput = await CalculateValue(WorkingMaxBoundary, token).ConfigureAwaitWithDefault();
                    if (MaxOutput < 0)
                    {
                        throw new RootNotWithinBracketingIntervalException();
                    }
                }
            }

            // Logged even when the first evaluation already converged and no bracket was built.
            Trace.WriteLine("Bracketing interval determined");
            PrintResults();
        }

        private async Task DetermineFunctionDirection(CancellationToken token)
        {
            // Positive current output: look for a negative output at MinBoundary first, then at
            // MaxBoundary.
            if (OutputFromFunction > 0)
            {
                MinOutput = await CalculateValue(MinBoundary, token).ConfigureAwaitWithDefault();
                if (MinOutput < 0)
                {
                    WorkingMinBoundary = MinBoundary;

                    WorkingMaxBoundary = InputToFunction;
                    MaxOutput = OutputFromFunction;
                }
                else
                {
                    // Assume minimum side of function is greater than a 0 response.
                    MaxOutput = await CalculateValue(MaxBoundary, token).ConfigureAwaitWithDefault();
                    // A negative output only at MaxBoundary means the function falls as the input
                    // rises.
                    if (MaxOutput < 0)
                    {
                        // After the swap, MinBoundary names the negative-output end. Example:
                        // bounds 100..900, f(500)=+2, f(100)=+5, f(900)=-3 give MinBoundary 900, a
                        // working minimum of 900 (-3) and a working maximum of 500 (+2).
                        SwapBoundaries();

                        WorkingMinBoundary = MinBoundary;

                        WorkingMaxBoundary = InputToFunction;
                        MinOutput = MaxOutput;
                        MaxOutput = OutputFromFunction;
                    }
                    else
                    {
                        // Neither boundary gives a negative output, so there is no sign change to
                        // bracket.
                        throw new RootNotWithinBracketingIntervalException();
                    }
                }
            }
            else
            {
                // Zero or negative current output: look for a positive output at MaxBoundary
                // first, then at MinBoundary.
                MaxOutput = await CalculateValue(MaxBoundary, token).ConfigureAwaitWithDefault();
                if (MaxOutput > 0)
                {
                    WorkingMaxBoundary = MaxBoundary;

                    WorkingMinBoundary = InputToFunction;
                    MinOutput = OutputFromFunction;
                }
                else
                {
                    // Assume maximum side of function is less than a 0 response.
                    MinOutput = await CalculateValue(MinBoundary, token).ConfigureAwaitWithDefault();
                    if (MinOutput > 0)
                    {
                        // Mirrors the positive branch: MaxBoundary ends up naming the
                        // positive-output end.
                        SwapBoundaries();

                        WorkingMaxBoundary = MaxBoundary;

                        WorkingMinBoundary = InputToFunction;
                        MaxOutput = MinOutput;
                        MinOutput = OutputFromFunction;
                    }
                    else
                    {
                        throw new RootNotWithinBracketingIntervalException();
                    }
                }
            }

            // Reached only when a bracket was found, so a failed probe is retried on the next
            // FindRoot.
            m_functionDirectionDetermined = true;
        }

        /// <summary>
        /// Changes the public bounds permanently, so later calls keep the swapped orientation.
        /// </summary>
        private void SwapBoundaries()
        {
            int temp = MaxBoundary;
            MaxBoundary = MinBoundary;
            MinBoundary = temp;
        }

        /// <summary>
        /// Linear interpolation from the working minimum toward the working maximum. Example:
        /// minimum 100 with output -3 and maximum 500 with output +2 give a step of 3/5 × 400 =
        /// 240, so the next input is 340.
        /// </summary>
        private async Task EstimateRoot(CancellationToken token)
        {
            // Estimate the root of the function using LaserTune method.
            double deltaY = MaxOutput - MinOutput;
            // The sign of the boundary span carries the direction, so a reversed bracket steps
            // downward.
            double approximationFact = (Math.Abs(MinOutput) / deltaY) * (WorkingMaxBoundary - WorkingMinBoundary);

            // Steps under one unit are forced to ±1 so the input always moves to a new integer.
            if (Math.Abs(approximationFact) < 1)
            {
                if (approximationFact < 0)
                {
                    approximationFact = -1;
                }
                else
                {
                    approximationFact = 1;
                }
            }

            // Math.Round defaults to rounding halves to even, so a step of 2.5 becomes 2.
            int inputValue = WorkingMinBoundary + (int)Math.Round(approximationFact);
            // The estimate landed on the already measured maximum, so it steps one unit back
            // toward the minimum.
            if (inputValue == WorkingMaxBoundary)
            {
                if (WorkingMaxBoundary > WorkingMinBoundary)
                {
                    inputValue--;
                }
                else
                {
                    inputValue++;
                }

                // The bounds are adjacent and no untried integer lies between them. The input is
                // left at the bound with the smaller absolute output before throwing.
                if (inputValue == WorkingMinBoundary)
                {
                    if (Math.Abs(MinOutput) < Math.Abs(MaxOutput))
                    {
                        InputToFunction = WorkingMinBoundary;
                    }
                    else
                    {
                        InputToFunction = WorkingMaxBoundary;
                    }

                    throw new ControlGranularityTooLowException();
                }
            }

            InputToFunction = inputValue;

            OutputFromFunction = await CalculateValue(InputToFunction, token).ConfigureAwaitWithDefault();

            // The new point replaces the bound on its own sign side, keeping the bracket's sign
            // change; a zero output replaces the maximum.
            if (OutputFromFunction < 0)
            {
                WorkingMinBoundary = InputToFunction;
                MinOutput = OutputFromFunction;
            }
            else
            {
                WorkingMaxBoundary = InputToFunction;
                MaxOutput = OutputFromFunction;
            }

            Trace.WriteLine("Improving estimate...");
            PrintResults();
        }

        /// <summary>
        /// Traces the iteration count and the working bounds with their outputs.
        /// </summary>
        private void PrintResults()
        {
            Trace.WriteLine("Iteration " + IterationsPerformed);
            Trace.WriteLine("MinBoundary = " + WorkingMinBoundary + " gives MinOutput = " + MinOutput);
            Trace.WriteLine("MaxBoundary = " + WorkingMaxBoundary + " gives MaxOutput = " + MaxOutput);
        }
    }
}
