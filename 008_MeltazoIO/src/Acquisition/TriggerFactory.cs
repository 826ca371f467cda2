using System;

namespace Meltazo.IO.Acquisition
{
	/// <summary>
	/// Builds a trigger from TriggerParams by choosing a creation method based on Source. Each
	/// method is protected virtual, so a subclass can replace how a source is built. The deviation
	/// sources reuse the value builders and wrap the result in DeviationTrigger. Every trigger
	/// built here is non-latching.
	/// </summary>
	public class TriggerFactory
	{
        public ITrigger CreateTrigger(TriggerParams triggerParams, TriggerDetectedCallback userCallback)
        {
			// Null parameters return a null trigger rather than throwing.
			if (triggerParams == null)
			{
				return null;
			}
			else
			{
				ITrigger trigger;

				switch (triggerParams.Source)
				{
					case TriggerSource.OnRequest:
						trigger = this.CreateOnRequestTrigger(triggerParams, userCallback);
						break;

					case TriggerSource.TPin:
						trigger = this.CreateTPinTrigger(triggerParams, userCallback);
						break;

					case TriggerSource.SignalStrength:
						trigger = this.CreateSignalStrengthTrigger(triggerParams, userCallback);
						break;

					case TriggerSource.AbsoluteValue:
						trigger = this.CreateAbsoluteValueTrigger(triggerParams, userCallback);
						break;

					case TriggerSource.Value:
						trigger = this.CreateValueTrigger(triggerParams, userCallback);
						break;

					case TriggerSource.AbsoluteDeviation:
						trigger = this.CreateAbsoluteDeviationTrigger(triggerParams, userCallback);
						break;

					case TriggerSource.Deviation:
						trigger = this.CreateDeviationTrigger(triggerParams, userCallback);
						break;

					// Unknown source values throw ArgumentException.
					default:
						throw new System.ArgumentException();
				}
				return trigger;
			}
        }

		protected virtual ITrigger CreateOnRequestTrigger(TriggerParams triggerParams, TriggerDetectedCallback userCallback)
		{
			// Each builder checks Source again because a subclass or a deviation builder can call
			// it directly.
			if (triggerParams.Source != TriggerSource.OnRequest)
			{
				throw new System.ArgumentException();
			}

			// The trigger fires only on explicit requests.
			return new Trigger(false, userCallback);
		}


		/// <summary>
		/// TPin and SignalStrength are not supported unless a subclass overrides these methods.
		/// </summary>
		protected virtual ITrigger CreateTPinTrigger(TriggerParams triggerParams, TriggerDetectedCallback userCallback)
		{
			throw new NotSupportedException();
		}

		protected virtual ITrigger CreateSignalStrengthTrigger(TriggerParams triggerParams, TriggerDetectedCallback userCallback)
		{
			throw new NotSupportedException();
		}

		protected virtual ITrigger CreateAbsoluteValueTrigger(TriggerParams triggerParams, TriggerDetectedCallback userCallback)
		{
			if (triggerParams.Source != TriggerSource.AbsoluteValue)
			{
				throw new System.ArgumentException();
			}

			ITrigger trigger = null;

			// Only the two level kinds are accepted here, and the edge kinds or None throw.
			switch (triggerParams.Kind)
			{
				case TriggerKind.LevelHigherThan:
					trigger = new AbsLevelTrigger(TriggerLevelKind.HigherThan, triggerParams.Level, false, userCallback);
					break;

				case TriggerKind.LevelLowerThan:
					trigger = new AbsLevelTrigger(TriggerLevelKind.LowerThan, triggerParams.Level, false, userCallback);
					break;

				default:
					throw new System.ArgumentException();
			}

			return trigger;
		}

		protected virtual ITrigger CreateValueTrigger(TriggerParams triggerParams, TriggerDetectedCallback userCallback)
		{
			if (triggerParams.Source != TriggerSource.Value)
			{
				throw new System.ArgumentException();
			}

			ITrigger trigger = null;

			// The three edge kinds map to EdgeTrigger slopes and the two level kinds to
			// LevelTrigger, while None throws.
			switch (triggerParams.Kind)
			{
				case TriggerKind.EdgeFalling:
					trigger = new EdgeTrigger(TriggerSlopeKind.Falling, triggerParams.Level, false, userCallback);
					break;

				case TriggerKind.EdgeRising:
					trigger = new EdgeTrigger(TriggerSlopeKind.Rising, triggerParams.Level, false, userCallback);
					break;

				case TriggerKind.EdgeRisingAndFalling:
					trigger = new EdgeTrigger(TriggerSlopeKind.Either, triggerParams.Level, false, userCallback);
					break;

				case TriggerKind.LevelHigherThan:
					trigger = new LevelTrigger(TriggerLevelKind.HigherThan, triggerParams.Level, false, userCallback);
					break;

				case TriggerKind.LevelLowerThan:
					trigger = new LevelTrigger(TriggerLevelKind.LowerThan, triggerParams.Level, false, userCallback);
					break;

				default:
					throw new System.ArgumentException();
			}

			return trigger;
		}

		protected virtual ITrigger CreateAbsoluteDeviationTrigger(TriggerParams triggerParams, TriggerDetectedCallback userCallback)
		{
			if (triggerParams.Source != TriggerSource.AbsoluteDeviation)
			{
				throw new System.ArgumentException();
			}

			// Source is rewritten on the caller's own object so that the check in the inner
			// builder passes, and the object keeps the new value after the call returns.
			triggerParams.Source = TriggerSource.AbsoluteValue;

			// The inner trigger compares level against the sample minus Target: with target 10 and
			// level 2, it fires when the absolute value of the sample minus 10 is above or below
			// 2.
			return new DeviationTrigger(this.CreateAbsoluteValueTrigger(triggerParams, userCallback), triggerParams.Target);
		}

		protected virtual ITrigger CreateDeviationTrigger(TriggerParams triggerParams, TriggerDetectedCallback userCallback)
		{
			if (triggerParams.Source != TriggerSource.Deviation)
			{
				throw new System.ArgumentException();
			}

			// As above, the caller's object now reads Value after this call.
			triggerParams.Source = TriggerSource.Value;

			return new DeviationTrigger(this.CreateValueTrigger(triggerParams, userCallback), triggerParams.Target);
		}
			
	}
}
