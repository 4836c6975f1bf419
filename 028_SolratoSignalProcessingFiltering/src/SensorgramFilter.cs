using System;
using System.Collections.Generic;

namespace Solrato.SignalProcessing.Filtering
{
	/// <summary>
	/// Setters validate first and then write under a lock on Parameters, so readers that lock see
	/// consistent values.
	/// </summary>
	public class SensorgramFilter : SingletonBase, IDisposable, ISensorgramFilter
	{
		List<double> _shortFilterLengthThresholds = new List<double>();
		List<double> _fastSlopeFilterThresholds = new List<double>();

		public float FastSlopeThreshold
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException();
				lock (Parameters)
				{
					Parameters.SlopeThresholdFast = value;
				}
			}
		}

		/// <summary>
		/// This writes ShortFilterLenThreshold, the threshold GetShortFilterThreshold reads.
		/// </summary>
		public float ShortFilterThreshold
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException();
				lock (Parameters)
				{
					Parameters.ShortFilterLenThreshold = value;
				}
			}
		}

		public float SlowSlopeThreshold
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException();
				lock (Parameters)
				{
					Parameters.SlopeThresholdSlow = value;
				}
			}
		}

		public float FastSlopeFactorForThresholdEstimation
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException();
				lock (Parameters)
				{
					Parameters.EstimatedFastSlopeFac = value;
				}
			}
		}

		public float ShortFilterFactorForThresholdEstimation
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException();
				lock (Parameters)
				{
					Parameters.ShortFilterThresholdFac = value;
				}
			}
		}

		public float SlowFilterRate
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException();
				lock (Parameters)
				{
					Parameters.FilterLenRateSlow = value;
				}
			}
		}

		public float FastFilterRate
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException();
				lock (Parameters)
				{
					Parameters.FilterLenRateFast = value;
				}
			}
		}

		/// <summary>
		/// Value is in ms, converted to samples: 500 ms at 0.1 s gives 5; must lie between 2 and
		/// SampleDelay.
		/// </summary>
		public int FastHalfSize
		{
			set
			{
				// SampleTime is read outside the lock, so a concurrent DeltaX change can affect
				// the conversion.
				double deltaXInSec = Parameters.SampleTime;
				var tmp = (int) Math.Round((1e-3 * value) / deltaXInSec, MidpointRounding.AwayFromZero);
				if (tmp < 2 || tmp > Parameters.SampleDelay)
				{
					throw new ArgumentOutOfRangeException();
				}

				lock (Parameters)
				{
					Parameters.FastHalfWindowSize = tmp;
				}
			}
		}

		public int SlowHalfSize
		{
			set
			{
				double deltaXInSec = Parameters.SampleTime;
				var tmp = (int) Math.Round((1e-3 * value) / deltaXInSec, MidpointRounding.AwayFromZero);
				if (tmp < 2 || tmp > Parameters.SampleDelay)
				{
					throw new ArgumentOutOfRangeException();
				}

				lock (Parameters)
				{
					Parameters.SlowHalfWindowSize = tmp;
				}
			}
		}

		/// <summary>
		/// Stored in seconds, not samples: 1000 ms gives 1.0; below 100 ms it is rejected.
		/// </summary>
		public int ShortFilterHalfSize
		{
			set
			{
				var calc = 1e-3f * value;
				if (calc < 0.1)
				{
					throw new ArgumentOutOfRangeException();
				}

				lock (Parameters)
				{
					Parameters.NormalizationWindowSize = calc;
				}
			}
		}

		public float ShortFilterLengthFactor
		{
			set
			{
				if (value < 0) throw new ArgumentOutOfRangeException();
				lock (Parameters)
				{
					Parameters.ShortFilterLenFac = value;
				}
			}
		}

		protected virtual void Dispose(bool disposing)
		{
			lock (Parameters)
			{
				if (!DisposedValue)
				{
				}

				DisposedValue = true;
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		///     Gets the sample delay
		/// </summary>
		/// <returns>Sample delay</returns>
		public short GetDelay()
		{
			return (short) Parameters.SampleDelay;
		}

		/// <summary>
		///     Sets the sample delay. Matches with init_sensorgram_filter.m line 26. The only difference is that zero is not
		///     allowed since Parameters.SampleDelay > 0
		/// </summary>
		/// <param name="delay">A delay in ms of at least 300</param>
		public void SetDelay(short delay)
		{
			lock (Parameters)
			{
				// 300 ms is the minimum; at the default 0.1 s this is 3 samples.
				if (delay < 300)
				{
					throw new ArgumentOutOfRangeException();
				}

				double deltaXInSec = Parameters.SampleTime;
				// Rounded half away from zero, e.g. 350 ms at 0.1 s gives 4 samples.
				var delayinwindows = (int) Math.Round((1e-3 * delay) / deltaXInSec, MidpointRounding.AwayFromZero);
				Parameters.SampleDelay = delayinwindows;
			}
		}

		internal double GetShortFilterThreshold()
		{
			return Parameters.ShortFilterLenThreshold;
		}

		internal double GetFastFilterThreshold()
		{
			return Parameters.SlopeThresholdFast;
		}

		public SensorgramFilter()
		{
		}

		/// <summary>
		/// Shared instance; each new SensorgramFilter still gets its own Parameters from
		/// SingletonBase.
		/// </summary>
		public static readonly SensorgramFilter Instance = new SensorgramFilter();

		/// <summary>
		///     Calculates the short filter threshold. The minimum length that we allow for the short filter.
		///     Matches with init_sensorgram_filter.m line 43 and calc_short_filt_len_threshold
		/// </summary>
		/// <param name="filterCurve">Curve that is being filtered</param>
		internal void UpdateThresholds(FilterCurve filterCurve)
		{
			//Lock on the sensorgram filter because this variable should not be changed until this is done.
			lock (Parameters)
			{
				// Holding the lock across both updates keeps the two thresholds from changing
				// mid-calculation.
				var holder = new List<double> {GetShortFilterThreshold()};
				// -> This sets the ShortFilterLenThreshold
				Parameters.ShortFilterLenThreshold = filterCurve.Sensorgram.CalcShortFilterLenThreshold(
					ref _shortFilterLengthThresholds, holder, GetShortFilterThreshold(), true);
				holder = new List<double> {GetFastFilterThreshold()};
				// -> This sets the SlopeThresholdFast
				Parameters.SlopeThresholdFast = filterCurve.Sensorgram.CalcShortFilterLenThreshold(
					ref _fastSlopeFilterThresholds, holder, GetFastFilterThreshold(), true);
			}
		}
	}
}
