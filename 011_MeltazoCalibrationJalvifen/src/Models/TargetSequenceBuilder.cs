/*
 * Expands a TestMethod's list of targets into TargetSequence, the ordered list of Target visits,
 * choosing the pattern from TargetSequenceKind and IsBidirectional. CreateTargetSequence is the
 * entry point: it clears the sequence, rejects unknown kinds and dispatches to one generator per
 * kind. Each generator appends entries carrying run index, target index, approach direction and
 * value. Every generator takes the forward direction from the first two targets through
 * DetermineApproachDirection and derives the reverse direction from it. The Linear, ISO-10360 and
 * Pilgrim generators number entries with a running Order counter across all runs; the Pendulum
 * generators do not set Order.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public static class TargetSequenceBuilder
    {
        /// <summary>
        /// Case-sensitive exact match against the four kind names that CreateTargetSequence
        /// dispatches on; null or any other spelling returns false.
        /// </summary>
        public static bool IsRecognizedSequenceKind(string sequenceKind)
        {
            return sequenceKind == "Linear" || sequenceKind == "Pilgrim" || sequenceKind == "Pendulum" || sequenceKind == "ISO-10360";
        }

        /// <summary>
        /// Extension method that rebuilds tm.TargetSequence in place from tm.Targets,
        /// tm.NumberOfRuns and tm.IsBidirectional, so those must be set first. Existing entries are
        /// discarded, so a second call gives the same sequence rather than a doubled one.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static void CreateTargetSequence(this TestMethod tm)
        {
            Guard.ArgumentNotNull(tm, "tm");

            // Cleared before the kind check, so an unrecognized kind throws
            // InvalidOperationException and leaves an empty sequence rather than the previous one.
            tm.TargetSequence.Clear();

            if (!IsRecognizedSequenceKind(tm.TargetSequenceKind))
            {
                throw new InvalidOperationException("Invalid target sequence");
            }

            tm.TargetSequence.Clear();

            if (tm.TargetSequenceKind == "Pilgrim")
            {
                GeneratePilgrimTargetSequence(tm);
            }
            else if (tm.TargetSequenceKind == "Linear")
            {
                GenerateLinearTargetSequence(tm);
            }
            else if (tm.TargetSequenceKind == "ISO-10360")
            {
                GenerateIso10360TargetSequence(tm);
            }
            else if (tm.TargetSequenceKind == "Pendulum")
            {
                GeneratePendulumTargetSequence(tm);
            }
        }

        private static void GenerateIso10360TargetSequence(TestMethod tm)
        {
            // ISO 10360 tests support only unidirectional approach.
            if (tm.IsBidirectional)
                throw new NotSupportedException();

            GenerateUnidirectionalIso10360TargetSequence(tm);
        }

        /// <summary>
        /// Each run emits one pair per target after the first: Targets[0], then Targets[i].
        /// TargetIndex numbers positions within the run (0, 1, 2, ...) rather than indexing
        /// Targets. Example: targets 0, 10, 20 with 2 runs give the values 0, 10, 0, 20 in each
        /// run, with TargetIndex 0 to 3 per run and Order 0 to 7 overall. With fewer than two
        /// targets nothing is added.
        /// </summary>
        private static void GenerateUnidirectionalIso10360TargetSequence(TestMethod tm)
        {
            // Declared outside the run loop so Order keeps counting across runs and is unique in
            // the whole sequence.
            int order = 0;

            for (int run = 0; run < tm.NumberOfRuns; run++)
            {
                ApproachDirectionKind direction = ApproachDirectionKind.Forward;

                // With fewer than two targets there is nothing to compare, so the direction stays
                // Forward.
                if (tm.Targets.Count > 1)
                {
                    direction = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
                }

                // Add the first (zeroth) target again so that each target begins
                // from the same position, i.e. 0, 10, 0, 20, 0, 30, 0, 40...

                for (int i = 1; i < tm.Targets.Count; i++)
                {
                    // Zeroeth target
                    tm.TargetSequence.Add(new Target
                    {
                        RunIndex = run,
                        TargetIndex = (i - 1) * 2,
                        ApproachDirection = direction,
                        Value = tm.Targets[0].Value,
                        Order = order++
                    });

                    // Target[i]
                    tm.TargetSequence.Add(new Target
                    {
                        RunIndex = run,
                        TargetIndex = (i - 1) * 2 + 1,
                        ApproachDirection = direction,
                        Value = tm.Targets[i].Value,
                        Order = order++
                    });
                }
            }
        }

        /// <summary>
        /// Each run walks the targets in list order. When bidirectional, it then walks back in
        /// reverse list order with the opposite direction, so the last target is visited twice in a
        /// row. Example: targets 0, 10, 20, bidirectional, with 2 runs give 0F, 10F, 20F, 20R, 10R,
        /// 0R per run: 12 entries with Order 0 to 11. Here TargetIndex indexes Targets.
        /// </summary>
        private static void GenerateLinearTargetSequence(TestMethod tm)
        {
            int order = 0;

            for (int run = 0; run < tm.NumberOfRuns; run++)
            {
                // Declared inside the run loop so the flip made for the return pass does not carry
                // into the next run's outward pass.
                ApproachDirectionKind direction = ApproachDirectionKind.Forward;

                if (tm.Targets.Count > 1)
                {
                    direction = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
                }

                for (int i = 0; i < tm.Targets.Count; i++)
                {
                    tm.TargetSequence.Add(new Target
                    {
                        RunIndex = run,
                        TargetIndex = i,
                        ApproachDirection = direction,
                        Value = tm.Targets[i].Value,
                        Order = order++
                    });
                }

                if (tm.IsBidirectional)
                {
                    direction = OppositeDirection(direction);

                    for (int i = tm.Targets.Count - 1; i >= 0; i--)
                    {
                        tm.TargetSequence.Add(new Target
                        {
                            RunIndex = run,
                            TargetIndex = i,
                            ApproachDirection = direction,
                            Value = tm.Targets[i].Value,
                            Order = order++
                        });
                    }
                }
            }
        }

        private static void GeneratePilgrimTargetSequence(TestMethod tm)
        {
            if (tm.IsBidirectional)
                GenerateBidirectionalPilgrimTargetSequence(tm);
            else
                GenerateUnidirectionalPilgrimTargetSequence(tm);
        }

        private static void GeneratePendulumTargetSequence(TestMethod tm)
        {
            if (tm.IsBidirectional)
                GenerateBidirectionalPendulumTargetSequence(tm);
            else
                GenerateUnidirectionalPendulumTargetSequence(tm);
        }

        /// <summary>
        /// Groups visits by target: each target is repeated NumberOfRuns times in one direction
        /// before moving on. Example: targets 0 and 10 with 3 runs give 0, 0, 0, 10, 10, 10, with
        /// RunIndex 0, 1, 2 at each target. Order is not assigned.
        /// </summary>
        private static void GenerateUnidirectionalPendulumTargetSequence(TestMethod tm)
        {
            ApproachDirectionKind direction = ApproachDirectionKind.Forward;

            if (tm.Targets.Count > 1)
            {
                direction = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
            }

            for (int targetIndex = 0; targetIndex < tm.Targets.Count; ++targetIndex)
            {
                for (int run = 0; run < tm.NumberOfRuns; run++)
                {
                    var target = new Target
                    {
                        RunIndex = run,
                        TargetIndex = targetIndex,
                        ApproachDirection = direction,
                        Value = tm.Targets[targetIndex].Value,
                    };
                    
                    tm.TargetSequence.Add(target);
                }
            }
        }


        /// <summary>
        /// Like the unidirectional pendulum, but each run at a target adds a forward entry and then
        /// a reverse entry at the same value. Example: targets 0 and 10 with 2 runs give 0F, 0R,
        /// 0F, 0R, 10F, 10R, 10F, 10R. Order is not assigned.
        /// </summary>
        private static void GenerateBidirectionalPendulumTargetSequence(TestMethod tm)
        {
            ApproachDirectionKind forward = ApproachDirectionKind.Forward;
            if (tm.Targets.Count > 1)
                forward = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
            // Same result as OppositeDirection(forward).
            var reverse = forward == ApproachDirectionKind.Forward ? ApproachDirectionKind.Reverse : ApproachDirectionKind.Forward;

            for (int targetIndex = 0; targetIndex < tm.Targets.Count; ++targetIndex)
            {
                for (int run = 0; run < tm.NumberOfRuns; run++)
                {
                    var target = new Target
                    {
                        RunIndex = run,
                        TargetIndex = targetIndex,
                        ApproachDirection = forward,
                        Value = tm.Targets[targetIndex].Value,
                    };                    
                    tm.TargetSequence.Add(target);

                    var backTarget = new Target
                    {
                        RunIndex = run,
                        TargetIndex = targetIndex,
                        ApproachDirection = reverse,
                        Value = tm.Targets[targetIndex].Value,
                    };                    
                    tm.TargetSequence.Add(backTarget);
                }
            }
        }

        /// <summary>
        /// Steps through adjacent target pairs so each target gets NumberOfRuns forward and
        /// NumberOfRuns reverse entries, 2 × n × runs in all. Example: targets A, B, C with 2 runs
        /// give stage 1: A F, A F; stage 2: B F, A R, B F, A R, then C F, B R, C F, B R; stage 3: C
        /// R, C R. Stages 1 and 3 index Targets[0] and Targets[n - 1], so at least one target is
        /// needed when runs is above zero.
        /// </summary>
        private static void GenerateBidirectionalPilgrimTargetSequence(TestMethod tm)
        {
            int order = 0;
            ApproachDirectionKind forward = ApproachDirectionKind.Forward;

            if (tm.Targets.Count > 1)
            {
                forward = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
            }

            ApproachDirectionKind reverse = OppositeDirection(forward);
            int n = tm.Targets.Count;
            int runs = tm.NumberOfRuns;

            // Stage 1: revolve around the zeroth target
            for (int run = 0; run < runs; run++)
            {
                tm.TargetSequence.Add(new Target
                {
                    RunIndex = run,
                    TargetIndex = 0,
                    ApproachDirection = forward,
                    Value = tm.Targets[0].Value,
                    Order = order++
                });
            }

            // Stage 2: revolve around the pair of targets on the right of the zeroth target
            for (int i = 1; i < n; i++)
            {
                for (int run = 0; run < runs; run++)
                {
                    tm.TargetSequence.Add(new Target
                    {
                        RunIndex = run,
                        TargetIndex = i,
                        ApproachDirection = forward,
                        Value = tm.Targets[i].Value,
                        Order = order++
                    });

                    // Reverse visits land on Targets[i - 1], so after this loop every target
                    // except the last has its reverse entries; stage 3 adds the last target's.
                    tm.TargetSequence.Add(new Target
                    {
                        RunIndex = run,
                        TargetIndex = i - 1,
                        ApproachDirection = reverse,
                        Value = tm.Targets[i - 1].Value,
                        Order = order++
                    });
                }
            }

            // Stage 3: keep the final targte (the last on the right of the zeroth target)
            for (int run = 0; run < runs; run++)
            {
                tm.TargetSequence.Add(new Target
                {
                    RunIndex = run,
                    TargetIndex = n - 1,
                    ApproachDirection = reverse,
                    Value = tm.Targets[n - 1].Value,
                    Order = order++
                });
            }
        }

        /// <summary>
        /// Same visit pattern as the unidirectional pendulum, with each target repeated
        /// NumberOfRuns times in one direction, but Order is numbered 0, 1, 2 ... across the whole
        /// sequence.
        /// </summary>
        private static void GenerateUnidirectionalPilgrimTargetSequence(TestMethod tm)
        {
            int order = 0;

            ApproachDirectionKind forward = ApproachDirectionKind.Forward;

            if (tm.Targets.Count > 1)
            {
                forward = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
            }

            int n = tm.Targets.Count;
            int runs = tm.NumberOfRuns;

            for (int i = 0; i < n; i++)
            {
                for (int run = 0; run < runs; run++)
                {
                    tm.TargetSequence.Add(new Target
                    {
                        RunIndex = run,
                        TargetIndex = i,
                        ApproachDirection = forward,
                        Value = tm.Targets[i].Value,
                        Order = order++
                    });
                }
            }
        }

        /// <summary>
        /// Forward when target1 &lt;= target2, so equal values count as Forward and (50, 0) gives
        /// Reverse. A NaN in either argument makes the comparison false and gives Reverse.
        /// </summary>
        public static ApproachDirectionKind DetermineApproachDirection(double target1, double target2)
        {
            var approach = target1 <= target2 ? ApproachDirectionKind.Forward : ApproachDirectionKind.Reverse;
            return approach;
        }

        /// <summary>
        /// Any value other than Forward maps to Forward.
        /// </summary>
        public static ApproachDirectionKind OppositeDirection(ApproachDirectionKind direction)
        {
            return direction == ApproachDirectionKind.Forward ? ApproachDirectionKind.Reverse : ApproachDirectionKind.Forward;
        }
    }
}
