using System;
using System.Collections.Generic;
using System.Linq;

namespace Solrato.SignalProcessing.Filtering.LinearRegression
{
	/// <summary>
	/// Caches sum, mean and squared deviations; the values are copied once so the cache cannot go
	/// stale.
	/// </summary>
	public class DoubleValuesCalculator
	{
		private readonly double[] _values;
		private double? _mean;
		private double? _sum;
		private double? _squaredStandardDeviation;

		/// <summary>
		///     Creates a new instance of the DoubleValuesCalculator
		/// </summary>
		/// <param name="values">List of values to do statistics for.</param>
		public DoubleValuesCalculator(IEnumerable<double> values)
		{
			if (values == null)
			{
				throw new ArgumentNullException("values");
			}

			_values = values.ToArray();
		}

		public int Length
		{
			get { return _values.Length; }
		}

		/// <summary>
		///     Summarize the values.
		/// </summary>
		/// <returns>The summary.</returns>
		public double Sum()
		{
			if (_sum != null)
			{
				return _sum.Value;
			}

			double sum = 0;

			foreach (double value in _values)
			{
				sum += value;
			}

			_sum = sum;
			return _sum.Value;
		}

		/// <summary>
		///     Sum of squared deviations of the values.
		/// </summary>
		/// <returns>The variance.</returns>
		public double SumOfSquaredDeviations()
		{
			// Returns the raw sum of squares, not divided by the count; with no values the mean is
			// NaN and this returns 0.
			if (_squaredStandardDeviation != null)
			{
				return _squaredStandardDeviation.Value;
			}

			double mean = Mean();
			double squares = 0;

			foreach (double value in _values)
			{
				double diff = value - mean;
				squares += diff * diff;
			}

			_squaredStandardDeviation = squares;
			return _squaredStandardDeviation.Value;
		}

		/// <summary>
		///     The mean of the values.
		/// </summary>
		/// <returns>The mean, or NaN if there are no values.</returns>
		public double Mean()
		{
			if (_mean != null)
			{
				return _mean.Value;
			}

			// Not cached for empty input, so each call returns NaN again.
			if (_values.Length == 0)
			{
				return double.NaN;
			}

			_mean = Sum() / _values.Length;
			return _mean.Value;
		}

		/// <summary>
		///     The median of the values. If there are two "middle" values the average of those will be returned.
		/// </summary>
		/// <returns>The median, or NaN if there are no values.</returns>
		public double Median()
		{
			if (_values.Length == 0)
			{
				return double.NaN;
			}

			// Sorts a copy every call; the median is not cached.
			double[] sorted = _values.OrderBy(v => v).ToArray();

			if (IsEvenNumberOfData(sorted))
			{
				int mid = sorted.Length / 2;
				return Mean(sorted[mid - 1], sorted[mid]);
			}

			return sorted[sorted.Length / 2];
		}

		private static double Mean(double f1, double f2)
		{
			double y1 = f1;
			double y2 = f2;
			return (y1 + y2) / 2.0;
		}

		private static bool IsEvenNumberOfData(double[] sortedValues)
		{
			return (sortedValues.Length % 2) == 0;
		}

		public double this[int value] => _values[value];
	}
}

namespace Solrato.SignalProcessing.Filtering.LinearRegression
{
	/// <summary>
	///     Represents a linear fit of a set of doubles based on linear regression as opposed to the most basic standard - fit a
	///     line between the first and last point.
	///     s
	/// </summary>
	public class LinearRegression
	{
		/// <summary>
		///     Slope of the fitted line, null if it cannot be determined.
		/// </summary>
		public float? Slope { get; private set; }
		
		/// <summary>
		/// Residual standard error with count minus 2 degrees of freedom; with exactly 2 points it
		/// divides by zero and becomes null.
		/// </summary>
		public float? LinearRegressionStandardDeviation { get; private set; }

		/// <summary>
		///     Takes variable x and y values for linear regression as per
		///     http://en.wikipedia.org/wiki/Linear_regression#Simple_linear_regression, see linear regression for explanation of
		///     slope.
		/// </summary>
		/// <param name="xValues">List of values to fit</param>
		/// <param name="yValues">List of values to fit</param>
		public LinearRegression(IEnumerable<double> xValues, IEnumerable<double> yValues)
			: this(new DoubleValuesCalculator(xValues), new DoubleValuesCalculator(yValues))
		{
		}

		public LinearRegression(DoubleValuesCalculator xValues, DoubleValuesCalculator yValues)
		{
			if (yValues == null)
				throw new ArgumentNullException("yValues");
			if (xValues == null)
				throw new ArgumentNullException("xValues");
			if (xValues.Length != yValues.Length)
				throw new ArgumentException("xvalues and yvalues must be of same length");

			int count = xValues.Length;

			if (count < 2)
			{
				throw new ArgumentException("Too few points to find fitted line.");
			}

			// http://en.wikipedia.org/wiki/Linear_regression#Simple_linear_regression
			// http://mathworld.wolfram.com/LeastSquaresFitting.html
			double xTimeY = 0;
			double xvar = xValues.SumOfSquaredDeviations();
			
			// Zero spread in x, e.g. all x equal, makes the slope undefined, so both results stay
			// null.
			if (xvar > 0)
			{
				for (int i = 0; i < xValues.Length; i++)
				{
					// Mean() is cached after the first call, so calling it inside the loop costs
					// no recomputation.
					xTimeY += (xValues[i] - xValues.Mean())
					          * (yValues[i] - yValues.Mean());
				}

				Slope = (xTimeY / xvar).ToNullableFloat();
				LinearRegressionStandardDeviation =
					Math.Sqrt((yValues.SumOfSquaredDeviations() - xTimeY * xTimeY / xvar) / (count - 2)).ToNullableFloat();
			}
			else
			{
				// No spread in x: clear the slope and standard deviation.
				Slope = null;
				LinearRegressionStandardDeviation = null;
			}
		}
	}
}
namespace Solrato.SignalProcessing.Filtering.LinearRegression
{
	public static class NullableConverters
	{
		/// <summary>
		///     Converts a double to a nullable float, null if the value is not finite as a float.
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		public static float? ToNullableFloat(this double value)
		{
			if (double.IsNaN(value) || double.IsInfinity(value))
			{
				return null;
			}

			// A finite double above float range becomes infinity after the cast, which is also
			// mapped to null.
			var doubleAsFloat = (float) value;
			if (float.IsNaN(doubleAsFloat) || float.IsInfinity(doubleAsFloat))
			{
				return null;
			}

			return doubleAsFloat;
		}
	}
}
