namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;


    /// <summary>
    /// Provides a helper class for creating target
    /// sequences for a test method.
    /// </summary>
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public static class TargetSequenceBuilder {
        #region Static Methods

        /// <summary>
        /// Creates the target sequence for the given <see cref="TestMethod"/>.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static void CreateTargetSequence(this TestMethod tm) {
            // The existing sequence is cleared before validation, so an unrecognised kind leaves
            // TargetSequence empty and then throws.
            Guard.ArgumentNotNull(tm, "tm");
            tm.TargetSequence.Clear();
            // Kinds are matched exactly and case-sensitively against the four literal strings. A
            // null kind is rejected here.
            if (!IsRecognizedSequenceKind(tm.TargetSequenceKind)) {
                throw new System.InvalidOperationException("Invalid target sequence");
            }

            if (tm.TargetSequenceKind == "Pilgrim") {
                GeneratePilgrimTargetSequence(tm);
            }
            else if (tm.TargetSequenceKind == "Linear") {
                GenerateLinearTargetSequence(tm);
            }
            else if (tm.TargetSequenceKind == "ISO-10360") {
                GenerateIso10360TargetSequence(tm);
            }
            else if (tm.TargetSequenceKind == "Pendulum") {
                GeneratePendulumTargetSequence(tm);
            }
        }

        /// <summary>
        /// Determines whether the given string is recognized as
        /// a target sequence kind.
        /// </summary>
        /// <param name="sequenceKind">
        /// The sequence kind to check.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if the string is recognized; otherwise
        /// <see langword="false"/>.
        /// </returns>
        public static bool IsRecognizedSequenceKind(string sequenceKind) {
            // This must list the same strings as the dispatch in CreateTargetSequence, or a kind
            // could pass validation and then generate nothing.
            return sequenceKind == "Linear" ||
                sequenceKind == "Pilgrim" ||
                sequenceKind == "Pendulum" ||
                sequenceKind == "ISO-10360";
        }

        /// <summary>
        /// Determines the approach direction to use, based upon the first 
        /// two targets.
        /// </summary>
        /// <param name="target1">
        /// The first target.
        /// </param>
        /// <param name="target2">
        /// The second target.
        /// </param>
        /// <returns>
        /// <see cref="ApproachDirectionKind.Forward"/> if the first target
        /// is less than or equal to the second target; otherwise,
        /// <see cref="ApproachDirectionKind.Reverse"/>.
        /// </returns>
        private static ApproachDirectionKind DetermineApproachDirection(double target1, double target2) {
            // Equal first two targets count as Forward, as does a list with fewer than two
            // targets, where callers never reach this method.
            return target1 <= target2
                ? ApproachDirectionKind.Forward
                : ApproachDirectionKind.Reverse;
        }

        /// <summary>
        /// Generates a bidirectional pendulum target sequence for the given
        /// test method.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        private static void GenerateBidirectionalPendulumTargetSequence(TestMethod tm) {
            // With fewer than two targets the direction stays Forward, because there is no second
            // value to compare with.
            ApproachDirectionKind dir = ApproachDirectionKind.Forward;
            if (tm.Targets.Count > 1) {
                dir = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
            }

            ApproachDirectionKind oppDir = dir == ApproachDirectionKind.Forward
                ? ApproachDirectionKind.Reverse
                : ApproachDirectionKind.Forward;

            // The loop is target-major: every run visits a target in both directions before the
            // next target. For targets {0,10} and 2 runs this gives 0F,0R,0F,0R,10F,10R,10F,10R.
            // Order is never set here, so every entry keeps its default of 0.
            for (int i = 0; i < tm.Targets.Count; i++) {
                for (int r = 0; r < tm.NumberOfRuns; r++) {
                    Target target = new Target {
                        RunIndex = r,
                        TargetIndex = i,
                        ApproachDirection = dir,
                        Value = tm.Targets[i].Value
                    };
                    tm.TargetSequence.Add(target);

                    Target oppTarget = new Target {
                        RunIndex = r,
                        TargetIndex = i,
                        ApproachDirection = oppDir,
                        Value = tm.Targets[i].Value
                    };
                    tm.TargetSequence.Add(oppTarget);
                }
            }
        }

        /// <summary>
        /// Generates a bidirectional pilgrim target sequence for the given
        /// test method.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        private static void GenerateBidirectionalPilgrimTargetSequence(TestMethod tm) {
            // The sequence goes out to the first target, then each step pairs a forward approach
            // to the next target with a reverse approach back to the previous one, then finishes
            // on the last target in reverse. With targets {0,10,20} and 1 run, Order runs
            // 0F,10F,0R,20F,10R,20R.
            int order = 0;
            ApproachDirectionKind dir = ApproachDirectionKind.Forward;
            if (tm.Targets.Count > 1) {
                dir = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
            }

            ApproachDirectionKind oppDir = OppositeDirection(dir);
            int numTargets = tm.Targets.Count;
            int numRuns = tm.NumberOfRuns;

            // Unlike the other branches, this indexes Targets[0] without checking the count, so an
            // empty target list throws when runs are above zero.
            for (int run = 0; run < numRuns; run++) {
                tm.TargetSequence.Add(new Target {
                    RunIndex = run,
                    TargetIndex = 0,
                    ApproachDirection = dir,
                    Value = tm.Targets[0].Value,
                    Order = order++
                });
            }

            // Both entries are added for every run before moving on, so within a step the runs
            // alternate between the forward entry and the reverse entry.
            for (int target = 1; target < numTargets; target++) {
                for (int run = 0; run < numRuns; run++) {
                    tm.TargetSequence.Add(new Target {
                        RunIndex = run,
                        TargetIndex = target,
                        ApproachDirection = dir,
                        Value = tm.Targets[target].Value,
                        Order = order++
                    });
                    tm.TargetSequence.Add(new Target {
                        RunIndex = run,
                        TargetIndex = target - 1,
                        ApproachDirection = oppDir,
                        Value = tm.Targets[target - 1].Value,
                        Order = order++
                    });
                }
            }

            // The closing reverse approach to the last target gives each target one forward and
            // one reverse entry per run. With a single target, first and last are the same target.
            for (int run = 0; run < numRuns; run++) {
                tm.TargetSequence.Add(new Target {
                    RunIndex = run,
                    TargetIndex = numTargets - 1,
                    ApproachDirection = oppDir,
                    Value = tm.Targets[numTargets - 1].Value,
                    Order = order++
                });
            }
        }

        /// <summary>
        /// Generates an ISO-10360 target sequence for the given test
        /// method.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        private static void GenerateIso10360TargetSequence(TestMethod tm) {
            // Only one-way ISO-10360 sequences are generated. A bidirectional method leaves
            // TargetSequence empty and throws.
            if (tm.IsBidirectional) {
                throw new NotSupportedException();
            }

            GenerateUnidirectionalIso10360TargetSequence(tm);
        }

        /// <summary>
        /// Generates a linear target sequence for the given test
        /// method.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        private static void GenerateLinearTargetSequence(TestMethod tm) {
            int order = 0;

            // The direction is worked out again for each run and reset to the first-pass
            // direction, because the bidirectional branch below overwrites approachDir.
            for (int run = 0; run < tm.NumberOfRuns; run++) {
                ApproachDirectionKind approachDir = ApproachDirectionKind.Forward;
                if (tm.Targets.Count > 1) {
                    approachDir = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
                }

                for (int target = 0; target < tm.Targets.Count; target++) {
                    tm.TargetSequence.Add(new Target {
                        RunIndex = run,
                        TargetIndex = target,
                        ApproachDirection = approachDir,
                        Value = tm.Targets[target].Value,
                        Order = order++
                    });
                }

                if (tm.IsBidirectional) {
                    approachDir = approachDir == ApproachDirectionKind.Forward
                        ? ApproachDirectionKind.Reverse
                        : ApproachDirectionKind.Forward;

                    // The return pass walks the targets in reverse index order. Targets {0,10,20}
                    // give 0F,10F,20F,20R,10R,0R per run, with Order continuing across runs.
                    for (int target = tm.Targets.Count - 1; target >= 0; target--) {
                        tm.TargetSequence.Add(new Target {
                            RunIndex = run,
                            TargetIndex = target,
                            ApproachDirection = approachDir,
                            Value = tm.Targets[target].Value,
                            Order = order++
                        });
                    }
                }
            }
        }

        /// <summary>
        /// Generates a pendulum target sequence for the given test
        /// method.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        private static void GeneratePendulumTargetSequence(TestMethod tm) {
            if (tm.IsBidirectional) {
                GenerateBidirectionalPendulumTargetSequence(tm);
            }
            else {
                GenerateUnidirectionalPendulumTargetSequence(tm);
            }
        }

        /// <summary>
        /// Generates a pilgrim target sequence for the given test
        /// method.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        private static void GeneratePilgrimTargetSequence(TestMethod tm) {
            if (tm.IsBidirectional) {
                GenerateBidirectionalPilgrimTargetSequence(tm);
            }
            else {
                GenerateUnidirectionalPilgrimTargetSequence(tm);
            }
        }

        /// <summary>
        /// Generates an ISO-10360 target sequence for the given test
        /// method.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        private static void GenerateUnidirectionalIso10360TargetSequence(TestMethod tm) {
            int order = 0;
            for (int run = 0; run < tm.NumberOfRuns; run++) {
                ApproachDirectionKind approachDir = ApproachDirectionKind.Forward;
                if (tm.Targets.Count > 1) {
                    approachDir = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
                }

                // Targets[0] is treated as a base position. Each later target is preceded by a
                // visit to the base, so targets {0,10,20} give 0,10,0,20 per run with TargetIndex
                // values 0,1,2,3. TargetIndex counts the positions in this sequence, not indices
                // into Targets, and a single target produces nothing.
                for (int target = 1; target < tm.Targets.Count; target++) {
                    tm.TargetSequence.Add(new Target {
                        RunIndex = run,
                        TargetIndex = (target - 1) * 2,
                        ApproachDirection = approachDir,
                        Value = tm.Targets[0].Value,
                        Order = order++
                    });

                    tm.TargetSequence.Add(new Target {
                        RunIndex = run,
                        TargetIndex = (target - 1) * 2 + 1,
                        ApproachDirection = approachDir,
                        Value = tm.Targets[target].Value,
                        Order = order++
                    });
                }
            }
        }

        /// <summary>
        /// Generates a unidirectional pendulum target sequence for the given
        /// test method.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        private static void GenerateUnidirectionalPendulumTargetSequence(TestMethod tm) {
            ApproachDirectionKind dir = ApproachDirectionKind.Forward;
            if (tm.Targets.Count > 1) {
                dir = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
            }

            // This is the same target-major layout as the bidirectional pendulum, but one-way.
            // Order is left at 0 here too.
            for (int i = 0; i < tm.Targets.Count; i++) {
                for (int r = 0; r < tm.NumberOfRuns; r++) {
                    Target target = new Target {
                        RunIndex = r,
                        TargetIndex = i,
                        ApproachDirection = dir,
                        Value = tm.Targets[i].Value
                    };
                    tm.TargetSequence.Add(target);
                }
            }
        }

        /// <summary>
        /// Generates a unidirectional pilgrim target sequence for the given
        /// test method.
        /// </summary>
        /// <param name="tm">
        /// The test method to update.
        /// </param>
        private static void GenerateUnidirectionalPilgrimTargetSequence(TestMethod tm) {
            int order = 0;
            ApproachDirectionKind dir = ApproachDirectionKind.Forward;
            if (tm.Targets.Count > 1) {
                dir = DetermineApproachDirection(tm.Targets[0].Value, tm.Targets[1].Value);
            }

            int numTargets = tm.Targets.Count;
            int numRuns = tm.NumberOfRuns;

            // Each target is repeated for all runs before the next target. This layout is the same
            // as the one-way pendulum, except that Order is set.
            for (int target = 0; target < numTargets; target++) {
                for (int run = 0; run < numRuns; run++) {
                    tm.TargetSequence.Add(new Target {
                        RunIndex = run,
                        TargetIndex = target,
                        ApproachDirection = dir,
                        Value = tm.Targets[target].Value,
                        Order = order++
                    });
                }
            }
        }

        /// <summary>
        /// Reverses the specified direction.
        /// </summary>
        /// <param name="direction">
        /// The direction to reverse.
        /// </param>
        /// <returns>
        /// <see cref="ApproachDirectionKind.Reverse"/> if
        /// <paramref name="direction"/> is 
        /// <see cref=" ApproachDirectionKind.Forward"/>; otherwise
        /// <see cref="ApproachDirectionKind.Forward"/>.
        /// </returns>
        private static ApproachDirectionKind OppositeDirection(ApproachDirectionKind direction) {
            return direction == ApproachDirectionKind.Forward
                ? ApproachDirectionKind.Reverse
                : ApproachDirectionKind.Forward;
        }
        #endregion
    }
}
