using System;
using System.Linq;
using System.Collections.Generic;
using Solrato.SignalProcessing.Filtering.LinearRegression;

namespace Solrato.SignalProcessing.Filtering
{
    /// <summary>
    /// FilterCurve class represents one curve, and allows you to call <code>FilterSensorgramData</code> repeatedly with new
    /// chunks of data in the same manner as if the whole is filtered at once.
    /// </summary>
    /// <remarks>requires a SensorgramFilter instance.</remarks>
    public class FilterCurve : Curve
    {
        private readonly SensorgramFilter _sensorgramFilterInterface;
        private readonly Queue<int> _quality;
        private readonly ResampleHolder _resampHolder;

        private List<double> _shortFilterLengthThresholds;
        private List<double> _fastSlopeFilterThresholds;
        private Sensorgram _sensorgram;

        /// <summary>
        /// The sensorgram state used while filtering is under way; created on first use.
        /// </summary>
        internal Sensorgram Sensorgram
        {
            get { return _sensorgram ?? (_sensorgram = new Sensorgram(_sensorgramFilterInterface.Parameters)); }
        }

        public FilterCurve(SensorgramFilter sensorgramFilter)
        {
            _sensorgramFilterInterface = sensorgramFilter;
            _quality = new Queue<int>();
            _resampHolder = new ResampleHolder(1);
            _shortFilterLengthThresholds = new List<double>();
            _fastSlopeFilterThresholds = new List<double>();
        }

        /// <summary>
        /// Filters a chunk of data, collected with the other FilterCurve.FilterSensorgramData methods.
        /// </summary>
        /// <param name="yArray">
        /// Double 1D array of length nChunkPoints containing Raw data to be filtered.
        /// can be Nothing if lastDataSampleCollected is true
        /// </param>
        /// <param name="qualityArray">
        /// Ref to Integer 1D array of length nChunkPoints containing quality information at each raw data point.
        /// If Nothing, then valid quality assumed.
        /// </param>
        /// <param name="lastDataSampleCollected">Flag indicating that this is the last data point</param>
        /// <param name="resampleDeltaX">Needed resampling interval in ms of the filtered curve</param>
        public double[] FilterSensorgramData(double[] yArray, ref int[] qualityArray, bool lastDataSampleCollected, int resampleDeltaX = -1)
        {
            try
            {
                // With no valid LastX the first chunk starts one step before zero, so its first x
                // value becomes exactly 0.
                var currLastX = -_sensorgramFilterInterface.DeltaX / 1000f;
                GetValidLastX(ref currLastX);
                var xArray = CreateXArray(currLastX, yArray);
                return FilterSensorgramData(yArray, ref xArray, ref qualityArray, lastDataSampleCollected, resampleDeltaX);
            }
            catch (Exception)
            {
                Dispose();
                throw;
            }
        }

        /// <summary>
        /// Filters a chunk of data, collected with the other FilterCurve.FilterSensorgramData methods.
        /// </summary>
        /// 
        /// <param name="yArray">
        /// Double 1D array of length nChunkPoints containing Raw data to be filtered.
        /// can be Nothing if lastDataSampleCollected is true
        /// </param>
        /// <param name="xArray">x data of the chunk. Same size as yArray</param>
        /// <param name="qualityArray">
        /// Ref to Integer 1D array of length nChunkPoints containing quality information at each raw data point.
        /// If Nothing, then valid quality assumed.
        /// </param>
        /// <param name="lastDataSampleCollected">Flag indicating that this is the last data point</param>
        /// <param name="resampDeltaX">Needed resampling interval in ms of the filtered curve</param>
        /// <returns>Double 1D array of length nChunkPoints, filtered data</returns>     
        public double[] FilterSensorgramData(double[] yArray, ref float[] xArray, ref int[] qualityArray, bool lastDataSampleCollected, int resampDeltaX = -1)
        {
            return FilterSensorgramData(yArray, ref xArray, ref qualityArray, lastDataSampleCollected, resampDeltaX, null);
        }

        /// <param name="yFilt">Additional wanted filter data, may be null</param>    
        public double[] FilterSensorgramData(double[] yArray, ref float[] xArray, ref int[] qualityArray, bool lastDataSampleCollected, int resampDeltaX, double[] yFilt)
        {
            try
            {
                if (!lastDataSampleCollected)
                {
                    // Only a non-final chunk must carry data; the final call may pass null arrays
                    // and just flush.
                    if ((xArray == null | yArray == null || xArray.Length == 0 | yArray.Length != xArray.Length))
                    {
                        throw new SignalProcessingException(SignalProcessingExceptionType.BadInData, new Exception("xArray and yArray are Nothing or have different lengths"));
                    }
                }

                if (DeltaX > 100)
                {
                    throw new SignalProcessingException(SignalProcessingExceptionType.WrongSampleFrequency);
                }

                var resampleLen = CalculateResampleLen(resampDeltaX);
                // A resample interval shorter than half of DeltaX rounds to zero, and the raw
                // input is then returned unfiltered.
                if (resampleLen < 1) { return yArray; }

                var validIndex = 0;
                if (lastDataSampleCollected)
                {
                    // The final call goes straight to the flush, which filters this chunk together
                    // with the held-back samples.
                    return FlushLastData(ref qualityArray, yArray, resampDeltaX, yFilt);
                }

                lock (_sensorgramFilterInterface)
                {
                    // The filter outputs NaN while its delay buffer is still filling, so the first
                    // chunks return fewer samples than they received.
                    var filterArray = CalculateFilterOutput(yArray, xArray, false, yFilt);
                    validIndex = HandleNonValidOutput(yArray, filterArray, validIndex);
                    // Quality values are queued on input and dequeued on output, which keeps each
                    // flag aligned with its delayed filtered sample.
                    StoreQualityValues(qualityArray);
                    // The result is cut to the count of valid outputs; with none at all, both
                    // arrays become null.
                    yArray = HandleArraysForNonValidOutput(yArray, ref qualityArray, validIndex);
                    qualityArray = GetQualityDataFromDelayedSamples(qualityArray);
                    yArray = _resampHolder.Add(ref yArray, ref qualityArray, resampleLen, false);
                    // The next chunk's x values continue from the last time of this one.
                    LastX = xArray[xArray.GetUpperBound(0)];
                }

                return yArray;
            }
            catch (Exception)
            {
                Dispose();
                throw;
            }
        }

        /// <summary>
        /// Flush all samples currently in the filter and resampler queues
        /// </summary>
        /// <param name="yArray">
        /// Double 1D array of length nChunkPoints containing Raw data to be filtered.
        /// can be Nothing if lastDataSampleCollected Is true
        /// </param>
        /// <param name="qualityArray">
        /// Ref to Integer 1D array of length nChunkPoints containing quality information at each raw data point.
        /// If Nothing, then valid quality assumed.
        /// </param>
        /// <param name="resampleDeltaX">Needed resampling interval in ms of the filtered curve</param>
        public double[] FlushLastData(ref int[] qualityArray, double[] yArray = null, int resampleDeltaX = -1, double[] yFilt = null)
        {
            // Like the normal path, this returns the input unfiltered when the resample length
            // rounds below one.
            var resampleLen = CalculateResampleLen(resampleDeltaX);
            if (resampleLen < 1) { return yArray; }

            if (yArray == null)
            {
                yArray = new double[0];
            }
            lock (_sensorgramFilterInterface)
            {
                var lastXVal = -_sensorgramFilterInterface.DeltaX / 1000f;
                GetValidLastX(ref lastXVal);
                var xArray = CreateXArray(lastXVal, yArray);
                var filterArray = CalculateFilterOutput(yArray, xArray, true, yFilt);

                StoreQualityValues(qualityArray);
                yArray = GetValidDataWhenFlushing(yArray, ref qualityArray, filterArray, 0);

                // The thresholds learned during this curve are handed back before the state is
                // dropped.
                _sensorgramFilterInterface.UpdateThresholds(this);
                yArray = _resampHolder.Add(ref yArray, ref qualityArray, resampleLen, true);
                Dispose();
                // The next call creates a fresh Sensorgram, so a new curve starts with empty delay
                // buffers.
                _sensorgram = null;
            }
            return yArray;
        }

        private int[] GetQualityDataFromDelayedSamples(int[] qualityArray)
        {
            // Null quality input skips the dequeue, and no flags are returned for this chunk.
            if (_quality == null | qualityArray == null) { return null; }
            for (int i = 0; i < qualityArray.Length; i++)
            {
                // The queue holds at least as many values as there are valid outputs, because
                // every raw sample was enqueued before its output appeared.
                qualityArray[i] = _quality.Dequeue();
            }

            return qualityArray;
        }

        private static double[] HandleArraysForNonValidOutput(double[] yArray, ref int[] qualityArray, int index)
        {
            if (index == 0)
            {
                yArray = null;
                qualityArray = null;
            }
            else if (index < yArray.Length)
            {
                Array.Resize(ref yArray, index);
                if (qualityArray != null)
                {
                    Array.Resize(ref qualityArray, index);
                }
            }
            return yArray;
        }

        private void StoreQualityValues(int[] qualityArray)
        {
            if (qualityArray == null) { return; }
            foreach (var quality in qualityArray)
                _quality.Enqueue(quality);
        }

        /// <summary>
        /// Compacts the non-NaN filter outputs to the front of yArray, in place, and returns how
        /// many there are.
        /// </summary>
        private int HandleNonValidOutput(double[] yArray, double[] filterArray, int index)
        {
            foreach (var filterValue in filterArray)
            {
                if (!double.IsNaN(filterValue))
                {
                    yArray[index] = filterValue;
                    index += 1;
                }
            }
            return index;
        }

        private int CalculateResampleLen(int resampDeltaX)
        {
            var resampleLen = 1;
            if (resampDeltaX != -1)
            {
                // The number of input samples per output sample, so 50 ms at DeltaX 10 gives 5.
                resampleLen = (int)Math.Round(resampDeltaX / (float)DeltaX, MidpointRounding.AwayFromZero);
            }

            return resampleLen;
        }

        /// <summary>
        /// Remove NaN at flush since we should no longer wait for the first filter output.
        /// </summary>
        private double[] GetValidDataWhenFlushing(double[] yArray, ref int[] qualityArray, double[] filtValues, int index)
        {
            // After the flush the output can be longer than the input, because the held-back
            // samples are appended.
            Array.Resize(ref yArray, filtValues.Length);
            Array.Resize(ref qualityArray, filtValues.Length);
            foreach (double filterValue in filtValues)
            {
                if (!double.IsNaN(filterValue))
                {
                    yArray[index] = filterValue;
                    // Flushed tail samples have no queued flag left, so they keep the default
                    // value.
                    if (qualityArray != null & _quality.Count > 0)
                    {
                        qualityArray[index] = _quality.Dequeue();
                    }
                    index += 1;
                }
            }
            if (index >= filtValues.Length)
            {
                return yArray;
            }
            Array.Resize(ref yArray, index);
            Array.Resize(ref qualityArray, index);
            return yArray;
        }

        /// <summary>
        /// FilterWholeSensorgram takes y and x data as input and filters the complete sensorgram. 
        /// Beware that the input should preferably be in 1 kHz data.
        /// </summary>
        /// <param name="xArray">x data in seconds, should preferably be in 1 kHz data</param>
        /// <param name="yArray">ydata</param>
        /// <param name="yFilt">Additional data, normally used to get data to have the same wavelet filter length</param>
        /// <returns>ydata from filtered sensorgram</returns>
        public double[] FilterWholeSensorgram(ref float[] xArray, ref double[] yArray, double[] yFilt = null)
        {
            try
            {
                if (xArray.Length < 2) { return null; }
                if (xArray.Length != yArray.Length) { throw new SignalProcessingException(SignalProcessingExceptionType.BadInData, new Exception("xArray and yArray have different lengths")); }
                // Requires the first step to be at most 0.11 s and within 1 ms of DeltaX.
                if (((xArray[1] - xArray[0]) > 0.11) | Math.Abs(((xArray[1] - xArray[0]) * 1000f) - DeltaX) > 1)
                {
                    throw new SignalProcessingException(SignalProcessingExceptionType.WrongSampleFrequency);
                }
                var qualityArray = new int[xArray.Length];

                // The whole curve is passed as the last chunk, so a single call both filters it
                // and flushes it.
                yArray = FilterSensorgramData(yArray, ref xArray, ref qualityArray, true, -1, yFilt);
            }
            catch (SignalProcessingException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new SignalProcessingException(SignalProcessingExceptionType.MatlabException, ex);
            }

            return yArray;
        }

        private double[] CalculateFilterOutput(double[] y, float[] xArray, bool flushData, double[] yFilt = null)
        {
            try
            {
                // The filter works in double precision, while the times are stored as float.
                var x = xArray.Select(i => (double)i).ToArray();
                var shortFilterThreshold = _sensorgramFilterInterface.GetShortFilterThreshold();
                var fastFilterThreshold = _sensorgramFilterInterface.GetFastFilterThreshold();
                y = Sensorgram.FilterCurve(_sensorgramFilterInterface.Parameters, x, y, flushData, ref _shortFilterLengthThresholds,
                    ref shortFilterThreshold, ref _fastSlopeFilterThresholds, ref fastFilterThreshold, yFilt);
                // The thresholds the filter has adapted are written back to the shared parameters,
                // so the next chunk continues from them.
                _sensorgramFilterInterface.Parameters.ShortFilterLenThreshold = shortFilterThreshold;
                _sensorgramFilterInterface.Parameters.SlopeThresholdFast = fastFilterThreshold;
                if (flushData)
                {
                    // After a flush the time base restarts, so a following curve begins at zero
                    // again.
                    ResetLastX();
                }
            }
            catch (Exception ex)
            {
                throw new SignalProcessingException(SignalProcessingExceptionType.MatlabException, ex);
            }

            return y;
        }

        public override int DeltaX
        {
            get { return _sensorgramFilterInterface.DeltaX; }
            set
            {
                // The same limit on DeltaX as in FilterSensorgramData, enforced at set time.
                if (value > 100)
                    throw new ArgumentOutOfRangeException();
                _sensorgramFilterInterface.DeltaX = value;
            }
        }
    }
}
