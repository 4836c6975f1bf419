/*
 * Downsamples streamed samples in fixed-size blocks. Y values are averaged per block, quality
 * codes take the block maximum, and x values keep each block's last element. Add buffers each
 * incoming chunk and resamples the buffer. AddLastData flushes whatever the buffer still holds as
 * one final block. When useLastData is false, the static methods shrink their ref array to its
 * unconsumed tail, and that tail carries into the next Add.
 */
using System;

namespace Solrato.SignalProcessing.Filtering
{
	public class ResampleHolder
	{
		/// <summary>
		/// Holds samples not yet consumed by a complete block. The quality buffer is written at the
		/// same offsets, so both buffers must stay the same length.
		/// </summary>
		double[] _yArray;
		int[] _qualityArray;
		/// <summary>
		/// Block size used by the previous Add; a new size discards both buffers so blocks never
		/// mix sizes.
		/// </summary>
		int _lastResampleLength;

		public ResampleHolder(int resampleLen = 1)
		{
			_yArray = new double[0];
			_qualityArray = new int[0];
			_lastResampleLength = resampleLen;
		}

		public double[] Add(ref double[] yArray, ref int[] qualityArray, int resampleLen, bool useLastData)
		{
			// A block size of 1 means no resampling, so the chunk is returned unchanged and
			// nothing is buffered.
			if (resampleLen == 1 | yArray == null)
				return yArray;

			if (_lastResampleLength != resampleLen)
			{
				_lastResampleLength = resampleLen;
				_yArray = new double[0];
				if (qualityArray != null)
					_qualityArray = new int[0];
			}

			var start = _yArray.Length;
			Array.Resize(ref _yArray, yArray.Length + _yArray.Length);
			if (qualityArray != null)
			{
				Array.Resize(ref _qualityArray, qualityArray.Length + _qualityArray.Length);
				qualityArray.CopyTo(_qualityArray, start);
			}

			yArray.CopyTo(_yArray, start);

			// Both ref arguments are replaced by their resampled versions. The buffers keep only
			// the leftover tail, or nothing when useLastData is true.
			if (qualityArray != null)
				qualityArray = ResampleQualityArray(ref _qualityArray, resampleLen, useLastData);
			yArray = ResampleArray(ref _yArray, resampleLen, useLastData);

			return yArray;
		}

		public float[] AddLastData(ref float[] yArray, ref int[] qualityArray)
		{
			// Flushes the buffer as one block whose size equals the buffer length, so a buffer of
			// [1, 2, 3] appends the single value 2. Quality values are appended at index
			// yArray.Length, so qualityArray must be non-null and as long as yArray whenever
			// quality data is buffered.
			var start = yArray.Length;
			if (_qualityArray != null && _qualityArray.Length >= 1)
			{
				var tmpQuality = ResampleQualityArray(ref _qualityArray, _qualityArray.Length, true);
				Array.Resize(ref qualityArray, qualityArray.Length + tmpQuality.Length);
				tmpQuality.CopyTo(qualityArray, start);
			}

			if (_yArray != null && _yArray.Length >= 1)
			{
				double[] tmpResult = ResampleArray(ref _yArray, _yArray.Length, true);
				Array.Resize(ref yArray, yArray.Length + tmpResult.Length);
				for (var i = 0; i < tmpResult.Length; i++)
					yArray[start + i] = (float) tmpResult[i];
			}

			return yArray;
		}

		public static float[] ResampleXArray(ref float[] arrayToDownSample, int resampleLen, bool useLastData = true)
		{
			var tmpResult = new float[arrayToDownSample.Length];
			var countNow = 1;
			var count = 0;

			for (var i = 0; i <= arrayToDownSample.Length - 1; i++)
			{
				// On the final element of a short trailing block, the block size shrinks to the
				// count so far so the tail still yields an output. For example, [10, 20, 30, 40,
				// 50] with size 2 gives [20, 40, 50]; without useLastData it gives [20, 40] and
				// leaves [50] in the array.
				if (useLastData & i == arrayToDownSample.Length - 1 & countNow < resampleLen)
					resampleLen = countNow;
				if (countNow == resampleLen)
				{
					tmpResult[count] = arrayToDownSample[i];
					count++;
					countNow = 0;
				}

				countNow++;
			}

			Array.Resize(ref tmpResult, count);
			var index = 0;
			if (!useLastData)
			{
				// Moves the elements after the last complete block to the front so the resize
				// below keeps only them; with useLastData the array ends up empty.
				for (var i = count * resampleLen; i <= arrayToDownSample.Length - 1; i++)
				{
					arrayToDownSample[index] = arrayToDownSample[i];
					index++;
				}
			}

			Array.Resize(ref arrayToDownSample, index);
			return tmpResult;
		}

		public static int[] ResampleQualityArray(ref int[] qualityArray, int resampleLen, bool useLastData = true)
		{
			var tmpResult = new int[qualityArray.Length];
			var countNow = 1;
			var max = 0;
			var count = 0;

			for (var i = 0; i <= qualityArray.Length - 1; i++)
			{
				max = Math.Max(max, qualityArray[i]);
				if (useLastData & i == qualityArray.Length - 1 & countNow < resampleLen)
					resampleLen = countNow;
				if (countNow == resampleLen)
				{
					tmpResult[count] = max;
					count++;
					countNow = 0;
					max = 0;
				}

				countNow++;
			}

			Array.Resize(ref tmpResult, count);
			var index = 0;
			if (!useLastData)
			{
				for (var i = count * resampleLen; i <= qualityArray.Length - 1; i++)
				{
					qualityArray[index] = qualityArray[i];
					index++;
				}
			}

			Array.Resize(ref qualityArray, index);
			return tmpResult;
		}

		public static double[] ResampleArray(ref double[] arrayToDownSample, int resampleLen, bool useLastData = true)
		{
			var tmpResult = new double[arrayToDownSample.Length];
			var countNow = 1;
			double tmpSum = 0;
			var count = 0;

			for (var i = 0; i <= arrayToDownSample.Length - 1; i++)
			{
				tmpSum += arrayToDownSample[i];

				if (useLastData & i == arrayToDownSample.Length - 1 & countNow < resampleLen)
					resampleLen = countNow;

				if (countNow == resampleLen)
				{
					tmpResult[count] = tmpSum / resampleLen;
					count++;
					countNow = 0;
					tmpSum = 0;
				}

				countNow++;
			}

			Array.Resize(ref tmpResult, count);
			var index = 0;
			if (!useLastData)
			{
				for (var i = count * resampleLen; i <= arrayToDownSample.Length - 1; i++)
				{
					arrayToDownSample[index] = arrayToDownSample[i];
					index++;
				}
			}

			Array.Resize(ref arrayToDownSample, index);
			return tmpResult;
		}
	}
}
