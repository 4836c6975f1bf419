/*
 * Drives one FilterOneDatapoint over successive chunks and gathers statistics for its two adaptive
 * thresholds. At each normalization window boundary it captures the filter's running maxima. These
 * feed caller-owned lists of up to 100 entries. On the final chunk, the medians of those lists
 * become the new thresholds, and SampleDelay extra outputs drain the filter's delay.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Solrato.SignalProcessing.Filtering.LinearRegression;

namespace Solrato.SignalProcessing.Filtering
{
    internal class Sensorgram
    {
        private readonly FilterOneDatapoint _filter;
        /// <summary>
        /// Number of the next normalization window boundary, counted in multiples of
        /// NormalizationWindowSize from the filter's StartTime.
        /// </summary>
        private int _currentNormalizationWindow;

        public List<double> ShortFilterLengthThreshold = new List<double>();
        public List<double> SlopeThresholdFast = new List<double>();

        public Sensorgram(Parameters parameters)
        {
            _filter = new FilterOneDatapoint(parameters);
            _currentNormalizationWindow = 1;
        }

        public double[] FilterCurve(Parameters parameters, double[] x, double[] y, bool lastSamples, 
            ref List<double> shortFilterThresholdArray, ref double shortFilterLenThreshold, 
            ref List<double> slopeThresholdFastArray, ref double slopeThresholdFast, double[] yWantedFilt)
        {
            // The caller's thresholds are used while this chunk runs. The earlier parameter values
            // are kept as the prior passed to CalcShortFilterLenThreshold.
            var tempShortFilterLenThreshold = parameters.ShortFilterLenThreshold;
            parameters.ShortFilterLenThreshold = shortFilterLenThreshold;
            var tempSlopeThresholdFast = parameters.SlopeThresholdFast;
            parameters.SlopeThresholdFast = slopeThresholdFast;
            var yFilt = new double[x.Length];
            for (var i = 0; i < x.Length; i++)
            {
                double yWant = yWantedFilt == null ? double.NegativeInfinity : yWantedFilt[i];
                yFilt[i] = _filter.Filter(parameters, y[i], x[i], parameters.SampleDelay, yWant);
                UpdateThresholdArrays(parameters, x[i], _filter);

                if (ShortFilterLengthThreshold.Count > 0 && SlopeThresholdFast.Count > 0)
                {
                    // On non-final chunks this returns the prior, so the parameters revert to
                    // their values from before the call, while the captured value may be appended
                    // to the caller's list.
                    parameters.ShortFilterLenThreshold = CalcShortFilterLenThreshold(ref shortFilterThresholdArray,
                        ShortFilterLengthThreshold, tempShortFilterLenThreshold);
                    ShortFilterLengthThreshold = new List<double>();

                    parameters.SlopeThresholdFast = CalcShortFilterLenThreshold(ref slopeThresholdFastArray,
                        SlopeThresholdFast, tempSlopeThresholdFast);
                    SlopeThresholdFast = new List<double>();

                    _currentNormalizationWindow++;
                }
            }
            if (lastSamples) //Final iteration! 
            {
                var lastXValue = 0d;
                // An empty final chunk drains with time 0.
                if (x.Length != 0)
                {
                    lastXValue = x.Last();
                }

                yFilt = FlushLastSamples(parameters, ref shortFilterThresholdArray, ref shortFilterLenThreshold, ref slopeThresholdFastArray, 
                    ref slopeThresholdFast, yFilt, lastXValue);
            }

            return yFilt;
        }

        private double[] FlushLastSamples(Parameters parameters, ref List<double> shortFilterThresholdArray, ref double shortFilterLenThreshold,
            ref List<double> fastFilterThresholdArray, ref double fastFilterLenThreshold, IEnumerable<double> yFilt, double time)
        {
            // Passing an empty list and true returns the median of what has been gathered, or
            // keeps the current threshold if nothing was gathered.
            shortFilterLenThreshold = CalcShortFilterLenThreshold(ref shortFilterThresholdArray, new List<double>(),
                shortFilterLenThreshold, true);
            fastFilterLenThreshold = CalcShortFilterLenThreshold(ref fastFilterThresholdArray, new List<double>(),
                fastFilterLenThreshold, true);

            shortFilterThresholdArray = new List<double>();
            fastFilterThresholdArray = new List<double>();
            return yFilt.Concat(ExtractLastSamples(parameters, time)).ToArray();
        }

        /// <summary>
        /// A buffer is filled in up to 100 samples, used to obtain a median when the filter is finished.
        /// Before flushing, this is not used.
        /// </summary>
        public double CalcShortFilterLenThreshold(ref List<double> filterThreshold, List<double> filterThresholdToAdd,
             double priorFilterLenThreshold, bool calcFromArray = false)
        {
            // Because | binds tighter than &&, calcFromArray only relaxes the ten-times test. New
            // values are stored only when fewer than 100 are held and their maximum lies above 0
            // and below ten times the prior, so a non-positive prior admits none.
            if (filterThreshold.Count < 100 && filterThresholdToAdd.Count > 0 && filterThresholdToAdd.Max() > 0 && filterThresholdToAdd.Max() < priorFilterLenThreshold * 10 | calcFromArray)
            {
                filterThreshold.AddRange(filterThresholdToAdd);
            }

            if (calcFromArray && filterThreshold.Count > 0)
            {
                return GetMedian(filterThreshold.ToArray());
            }

            return priorFilterLenThreshold;

        }

        private static double GetMedian(double[] sourceNumbers)
        {
            var median = new DoubleValuesCalculator(sourceNumbers);
            return median.Median();
        }

        private void UpdateThresholdArrays(Parameters parameters, double time, FilterOneDatapoint filter)
        {
            // Fires only within half a sample of a boundary. With NormalizationWindowSize 10,
            // SampleTime 0.01 and window 1, elapsed times from 9.995 to 10.005 qualify.
            if (Math.Abs((time - filter.StartTime) / parameters.NormalizationWindowSize - _currentNormalizationWindow) >= (0.5 * parameters.SampleTime / parameters.NormalizationWindowSize))
            {
                return;
            }
            // Values are captured only for the first 100 windows, but the filter's maxima are
            // reset at every boundary.
            if (_currentNormalizationWindow < 101)
            {
                ShortFilterLengthThreshold.Clear();
                ShortFilterLengthThreshold.Add(filter.MaxShortFilterLengthThreshold);
                SlopeThresholdFast.Clear();
                SlopeThresholdFast.Add(filter.MaxSlopeThresholdFast);
            }
            filter.MaxShortFilterLengthThreshold = 0;
            filter.MaxSlopeThresholdFast = 0;
        }

        private IEnumerable<double> ExtractLastSamples(Parameters parameters, double time)
        {
            // Feeds SampleDelay NaN samples while the maximum half-length falls from SampleDelay -
            // 1 to 0. At step i, the NaNs occupy reversed indices 0 to i, and the averaging window
            // starts at index i + 1 or later, so the means exclude them.
            var maxFilterLen = parameters.SampleDelay - 1;
            var ret = new double[maxFilterLen + 1];
            for (var i = 0; i < ret.Length; i++)
            {
                ret[i] = _filter.Filter(parameters, double.NaN, time, maxFilterLen, double.NaN);
                maxFilterLen--;
            }
            return ret;
        }
    }
}
