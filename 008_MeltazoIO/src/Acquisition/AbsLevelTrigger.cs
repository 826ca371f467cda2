using Meltazo.IO.Properties;
using System;


namespace Meltazo.IO.Acquisition {
	/// <summary>
	/// A level trigger that compares the magnitude of each value, ignoring its sign, against a
	/// non-negative level.
	/// </summary>
	public class AbsLevelTrigger : LevelTrigger {
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <see cref="AbsLevelTrigger"/> class.
		/// </summary>
		/// <param name="levelKind">Kind of the level.</param>
		/// <param name="level">The level.</param>
		public AbsLevelTrigger(TriggerLevelKind levelKind, double level) : this(levelKind, level, false) {
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AbsLevelTrigger"/> class.
		/// </summary>
		/// <param name="levelKind">Kind of the level.</param>
		/// <param name="level">The level.</param>
		/// <param name="latches">if set to <c>true</c> [latches].</param>
		public AbsLevelTrigger(TriggerLevelKind levelKind, double level, bool latches) : this(levelKind, level, latches, null) {
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AbsLevelTrigger"/> class.
		/// </summary>
		/// <param name="levelKind">Kind of the level.</param>
		/// <param name="level">The level.</param>
		/// <param name="latches">if set to <c>true</c> [latches].</param>
		/// <param name="userCallback">The user callback.</param>
		/// <exception cref="System.ArgumentOutOfRangeException">level</exception>
		public AbsLevelTrigger(TriggerLevelKind levelKind, double level,  bool latches, TriggerDetectedCallback userCallback) : base(levelKind, level, latches, userCallback) {
			// A negative level is rejected because a magnitude can never fall below zero.
			if (level < 0.0) {
				throw new ArgumentOutOfRangeException("level");
			}
		}
		#endregion

		#region Overridables
		/// <summary>
		/// Internals the is trigger detected.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		protected override bool InternalIsTriggerDetected(double value) {
			// NaN never fires the trigger, whatever the trigger level kind.
			if (Double.IsNaN(value)) {
				return false;
			}

			TriggerLevelKind kind = TriggerLevelKind;
			double level = Level;
			bool detected = false;
			switch (kind) {
				case TriggerLevelKind.Above: {
					// Example: with level 2.0, a value of -3.0 fires Above because its magnitude
					// 3.0 exceeds 2.0.
					detected = Math.Abs(value) > level;
					break;
				}

				case TriggerLevelKind.Below: {
					detected = Math.Abs(value) < level;
					break;
				}
			}

			// Level kinds other than Above and Below never fire.
			return detected;
		}
		#endregion
	}
}
