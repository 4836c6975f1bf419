using System;
using System.Collections.Generic;
using System.Linq;

namespace Solrato.SignalProcessing.Filtering
{
	public class SingletonBase
	{
		/// <summary>
		/// Milliseconds, truncated: 0.1 s gives 100, and setting it changes how later ms-based
		/// setters convert.
		/// </summary>
		public int DeltaX
		{
			get { return (int) (Parameters.SampleTime * 1e3); }
			set
			{
				lock (Parameters)
				{
					Parameters.SampleTime = value * 1e-3;
				}
			}
		}

		protected bool DisposedValue;
		/// <summary>
		/// Each instance owns its Parameters, which also serves as the lock object for all
		/// parameter changes.
		/// </summary>
		internal Parameters Parameters = new Parameters();

		/// <summary>
		/// Returns the live dictionary, so callers can change values without validation or locking.
		/// </summary>
		public Dictionary<string, float> GetConfigParameters()
		{
			return Parameters.ParameterValues;
		}

		/// <summary>
		///     Checks if the parameters exist, if does it assigns the value if not it throws an invalid parameter, or if the value
		///     is wrong it throws an exception.
		/// </summary>
		public void SetConfigParameters(Dictionary<string, float> parameters)
		{
			var codes = "";

			// Valid entries are applied even when others fail; the exception lists every problem
			// at the end.
			foreach (var key in parameters.Keys.ToList())
			{
				lock (Parameters)
				{
					// A non-positive value is still stored by the prefix setter before being
					// reported as an error.
					bool valueNotPositive = parameters[key] <= 0;
					//check parameter name
					if (!Parameters.SetParamFromString(key, parameters[key]))
					{
						// Literal "\\n" markers are turned into real line breaks just before
						// throwing.
						codes += "Parameter " + key + " is not used\\n";
						continue;
					}

					if (valueNotPositive)
						codes += "Parameter " + key + " has an incorrect value, it should be > 0\\n";
				}
			}

			if (string.IsNullOrEmpty(codes))
				return;
			codes = codes.Replace("\\n", Environment.NewLine);
			throw new ArgumentException(codes);
		}
	}
}
