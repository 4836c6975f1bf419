using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Solrato.SignalProcessing.Filtering
{
	/// <summary>
	///     Parameters used in the Filtering process, excluding scalar input to SensorggramFilter
	///     Parameter class used from the matlab code: init_sensorgram_filter.m
	/// </summary>
	class Parameters
	{
		/// <summary>
		/// All values are stored as float, so integer parameters are truncated toward zero by their
		/// getters and double setters lose precision.
		/// </summary>
		public Dictionary<string, float> ParameterValues { get; private set; }

		/// <summary>
		/// Sample delay is a count of samples, not milliseconds; SetDelay converts from ms using
		/// SampleTime.
		/// </summary>
		public int SampleDelay
		{
			get => (int) ParameterValues["SampDelay"];
			set => ParameterValues["SampDelay"] = value;
		}

		/// <summary>
		/// Sample time is in seconds; the default 0.1 gives DeltaX of 100 ms.
		/// </summary>
		public double SampleTime
		{
			get => ParameterValues["SampTime"];
			set => ParameterValues["SampTime"] = (float) value;
		}

		public int MinLastHalfFiltLenSlow
		{
			get => (int) ParameterValues["MinLastHalfFiltLenSlow"];
			set => ParameterValues["MinLastHalfFiltLenSlow"] = value;
		}

		public int FastHalfWindowSize
		{
			get => (int) ParameterValues["FastHalfWindowSize"];
			set => ParameterValues["FastHalfWindowSize"] = value;
		}

		public int SlowHalfWindowSize
		{
			get => (int) ParameterValues["SlowHalfWindowSize"];
			set => ParameterValues["SlowHalfWindowSize"] = value;
		}

		public double EstimatedFastSlopeFac
		{
			get => ParameterValues["EstimatedFastSlopeFac"];
			set => ParameterValues["EstimatedFastSlopeFac"] = (float) value;
		}

		public double SlopeThresholdFast
		{
			get => ParameterValues["SlopeThresholdFast"];
			set => ParameterValues["SlopeThresholdFast"] = (float) value;
		}

		public double FilterLenRateFast
		{
			get => ParameterValues["FilterLenRateFast"];
			set => ParameterValues["FilterLenRateFast"] = (float) value;
		}

		public double SlopeThresholdSlow
		{
			get => ParameterValues["SlopeThresholdSlow"];
			set => ParameterValues["SlopeThresholdSlow"] = (float) value;
		}

		public double FilterLenRateSlow
		{
			get => ParameterValues["FilterLenRateSlow"];
			set => ParameterValues["FilterLenRateSlow"] = (float) value;
		}

		public double ShortFilterThresholdFac
		{
			get => ParameterValues["ShortFilterThresholdFac"];
			set => ParameterValues["ShortFilterThresholdFac"] = (float) value;
		}

		public double ShortFilterLenThreshold
		{
			get => ParameterValues["ShortFilterLenThreshold"];
			set => ParameterValues["ShortFilterLenThreshold"] = (float) value;
		}

		public double NormalizationWindowSize
		{
			get => ParameterValues["NormalizationWindowSize"];
			set => ParameterValues["NormalizationWindowSize"] = (float) value;
		}

		public double ShortFilterLenFac
		{
			get => ParameterValues["ShortFilterLenFac"];
			set => ParameterValues["ShortFilterLenFac"] = (float) value;
		}

		/// <summary>
		/// Every key read by the properties must be seeded here, otherwise the getters throw
		/// KeyNotFoundException.
		/// </summary>
		public Parameters()
		{
			ParameterValues = new Dictionary<string, float>
			{
				{
					"SampTime",
					0.1f
				},
				{
					"SampDelay",
					30f
				},
				{
					"SlopeThresholdFast",
					4f
				},
				{
					"SlopeThresholdSlow",
					0.5f
				},
				{
					"MinLastHalfFiltLenSlow",
					5f
				},
				{
					"FilterLenRateSlow",
					30f
				},
				{
					"FilterLenRateFast",
					30f
				},
				{
					"FastHalfWindowSize",
					5f
				},
				{
					"SlowHalfWindowSize",
					15f
				},
				{
					"ShortFilterLenFac",
					10f
				},
				{
					"ShortFilterLenThreshold",
					1f
				},
				{
					"NormalizationWindowSize",
					10f
				},
				{
					"EstimatedFastSlopeFac",
					1.5f
				},
				{
					"ShortFilterThresholdFac",
					1f
				}
			};
		}

		/// <summary>
		///     Compares the given string to the names of the parameters in the dictionary. If they match then the given value will
		///     be set to the index of the Dictionary
		/// </summary>
		/// <remarks>
		///     Parameter names are case-insensitive. This function allows name to have a partial match between the name and the
		///     name in the dictionary as long as the given name is the start of the parameter name in the dictionary
		/// </remarks>
		/// <param name="name">Name of the parameter to set</param>
		/// <param name="value">Value of the parameter to set</param>
		/// <returns>true if the parameter is used, false if the parameter is not used</returns>
		public bool SetParamFromString(string name, float value)
		{
			// Keys are copied to a list because the dictionary is written inside the loop.
			foreach (var key in ParameterValues.Keys.ToList())
			{
				// Prefix match, case-insensitive: "slope" matches whichever key starting with it
				// is enumerated first, and an empty name matches the first key.
				if (string.Compare(key, 0, name, 0, name.Length, true, CultureInfo.CurrentCulture) == 0)
				{
					ParameterValues[key] = value;
					return true;
				}
			}

			return false;
		}

		/// <summary>
		///     Finds the key that matches the given string and returns the key's value
		/// </summary>
		/// <remarks>
		///     The given string name must exactly match the key.
		///     If no key is found then float.NaN will be returned
		/// </remarks>
		/// <param name="name">Given string name of the key</param>
		/// <returns>The parameter's value, if no key is found returns float.Nan</returns>
		public float GetParamFromString(string name)
		{
			// Unlike SetParamFromString, this lookup is exact and case-sensitive.
			if (!ParameterValues.ContainsKey(name))
			{
				return float.NaN;
			}

			return ParameterValues[name];
		}
	}
}
