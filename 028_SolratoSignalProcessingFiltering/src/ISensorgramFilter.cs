/*
 * Declares the filter's configuration contract: write-only tuning properties, a delay getter and
 * setter, and whole-dictionary parameter access. SensorgramFilter implements it, turning
 * millisecond sizes into sample counts and rejecting out-of-range values.
 */
using System.Collections.Generic;

namespace Solrato.SignalProcessing.Filtering
{
	/// <summary>
	///     Interface contract for the sensorgram filter
	/// </summary>
	public interface ISensorgramFilter
	{
		float FastSlopeThreshold { set; }

		float ShortFilterThreshold { set; }

		float SlowSlopeThreshold { set; }

		float FastSlopeFactorForThresholdEstimation { set; }

		float ShortFilterFactorForThresholdEstimation { set; }

		float SlowFilterRate { set; }

		float FastFilterRate { set; }

		int FastHalfSize { set; }

		int SlowHalfSize { set; }

		int ShortFilterHalfSize { set; }

		float ShortFilterLengthFactor { set; }

		short GetDelay();
		void SetDelay(short delay);
		Dictionary<string, float> GetConfigParameters();
		void SetConfigParameters(Dictionary<string, float> parameters);
	}
}
