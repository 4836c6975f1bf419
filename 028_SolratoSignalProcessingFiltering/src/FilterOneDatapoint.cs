/*
 * Smooths a signal one sample at a time with a centred moving average whose half-length adapts to
 * the local shape of the data, and returns each output SampleDelay samples late. Each Filter call
 * pushes the new sample into a fixed-length data buffer, fits fast and slow local slopes by linear
 * regression and queues them. It then derives a half-length that shrinks where slopes exceed a
 * threshold, is raised again where the data fit a straight line well, and moves by at most one per
 * call. Filter also writes caps back into the shared Parameters object. The caller reads, and may
 * reset, the running maxima MaxShortFilterLengthThreshold and MaxSlopeThresholdFast.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Solrato.SignalProcessing.Filtering.LinearRegression;

namespace Solrato.SignalProcessing.Filtering
{
    internal class FilterOneDatapoint
    {
        private readonly Queue<double> _wantedFiltData;
        /// <summary>
        /// Set to 2 * SampleDelay + 1, so the sample SampleDelay steps old sits in the middle of
        /// the buffer; SampleDelay 3 gives 7.
        /// </summary>
        private readonly int _bufferLength;
        private readonly Queue<double> _dataBuffer;
        /// <summary>
        /// Slope buffers are filled newest-last and read reversed, so index 0 is the newest slope.
        /// </summary>
        private readonly Queue<double> _fastSlopeBuffer;
        private readonly Queue<double> _slowSlopeBuffer;
        /// <summary>
        /// Anchor for the line in CalculateLinearError; it stays NaN until the first non-NaN
        /// output.
        /// </summary>
        private double _priorFilteredData;
        /// <summary>
        /// Starts at -SampleDelay - 1 so that the step limit of one per call keeps the first
        /// SampleDelay half-lengths negative.
        /// </summary>
        private double _lastHalfFilterLength;
        private readonly List<double> _filtLength = new List<double>();

        public double StartTime { get; private set; }
        public int NoOfSamplesAdded { get; private set; }
        public double MaxShortFilterLengthThreshold { get; set; }
        public double MaxSlopeThresholdFast { get; set; }

        public FilterOneDatapoint(Parameters parameters)
        {
            _bufferLength = 2 * parameters.SampleDelay + 1;
            // All buffers start full of zeros so every index read later exists from the first
            // call.
            var init = new double[_bufferLength];
            for (var i = 0; i < init.Length; i++)
                init[i] = 0;
            _wantedFiltData = new Queue<double>(init);
            _dataBuffer = new Queue<double>(init);
            _fastSlopeBuffer = new Queue<double>(init);
            _slowSlopeBuffer = new Queue<double>(init);
            // double.MinValue marks StartTime as unset until the first Filter call stores the
            // first time value.
            StartTime = double.MinValue;
            NoOfSamplesAdded = 0;
            MaxShortFilterLengthThreshold = 0;
            MaxSlopeThresholdFast = 0;
            _lastHalfFilterLength = -parameters.SampleDelay - 1;
            _priorFilteredData = double.NaN;
        }

        /// <summary>
        /// Returns the new position of the first valid sample, which is sampleDelay - max length of half length
        /// if enough samples have been added.
        /// </summary>
        private int UpdateSlopeBuffer(Parameters parameters, int halfWindowSize, int maxFilterLength, Queue<double> slopeBuffer)
        {
            int sampleDelay = parameters.SampleDelay;
            // A maxFilterLength below SampleDelay moves the slope window away from the newest
            // samples by the difference.
            int minimumStartPos = sampleDelay - maxFilterLength;
            int minimumSlopeWindowSize = halfWindowSize + minimumStartPos;
            int slopeHalfWindowSize = Math.Min(halfWindowSize, maxFilterLength) - 1;
            var slope = 0d;
            // The slope stays 0 until enough samples have arrived to fill the regression window.
            if (NoOfSamplesAdded >= minimumSlopeWindowSize + slopeHalfWindowSize && slopeHalfWindowSize >= 0)
            {
                slope = CalculateSlope(slopeHalfWindowSize, minimumStartPos);
            }
            slopeBuffer.Enqueue(slope);
            Dequeue(slopeBuffer, parameters);

            // Returns the index, in the reversed slope buffer, of the slope centred on the sample
            // being output. With SampleDelay 5, maxFilterLength 5 and half window 3, the slope
            // window is centred 2 samples back and the output sample is 5 back. That slope was
            // pushed 3 calls ago, so it sits at index 3.
            return Math.Max(0, sampleDelay + Math.Min(0, -minimumSlopeWindowSize + 1));
        }

        public double Filter(Parameters parameters, double data, double time, int maxFilterLength, double wantedFiltData)
        {
            if (StartTime <= double.MinValue)
            {
                StartTime = time;
            }

            var sampleTime = parameters.SampleTime;
            var sampleDelay = parameters.SampleDelay;
            // These caps are written into the shared parameters, so they persist across calls.
            parameters.MinLastHalfFiltLenSlow = Math.Min(parameters.MinLastHalfFiltLenSlow, sampleDelay);
            maxFilterLength = Math.Min(maxFilterLength, sampleDelay);
            parameters.FastHalfWindowSize = Math.Min(parameters.FastHalfWindowSize, sampleDelay);
            parameters.SlowHalfWindowSize = Math.Min(parameters.SlowHalfWindowSize, sampleDelay);

            _dataBuffer.Enqueue(data);
            NoOfSamplesAdded += 1;

            var fastHalfWindowSizeActual = Math.Min(parameters.FastHalfWindowSize, maxFilterLength) - 1;
            var fastCentreSlopeBeforeFiltPos = UpdateSlopeBuffer(parameters, parameters.FastHalfWindowSize, maxFilterLength, _fastSlopeBuffer);
            var slowCentreSlopeBeforeFiltPos = UpdateSlopeBuffer(parameters, parameters.SlowHalfWindowSize, maxFilterLength, _slowSlopeBuffer);

            // The previous half-length plus one, never below 0, which is the largest value the
            // step limit allows this call.
            var possibleFilterLengthToUse = Math.Max(0, Round(_lastHalfFilterLength) + 1);

            // The slope-based length comes first. The linear-error bound can only raise it, and
            // the step limit is applied last.
            var halfFiltLen = CalculateHalfFiltLength(parameters, maxFilterLength, slowCentreSlopeBeforeFiltPos, possibleFilterLengthToUse, fastHalfWindowSizeActual, fastCentreSlopeBeforeFiltPos);
            halfFiltLen = LimitHalfFiltLenBasedOnLinearError(parameters, time, maxFilterLength, possibleFilterLengthToUse, 1, halfFiltLen);
            halfFiltLen = LimitHalfFiltLenBasedOnStepLength(halfFiltLen, 1);
            var halfFiltLenInt = Round(halfFiltLen);

            // The buffer is trimmed only after the slope and error steps, which read the extra
            // newest sample at reversed index 0. After trimming it holds 2 * SampleDelay + 1
            // values centred at index SampleDelay.
            Dequeue(_dataBuffer, parameters);

            if (!double.IsNegativeInfinity(wantedFiltData))
            {
                _wantedFiltData.Enqueue(wantedFiltData);
                _wantedFiltData.Dequeue();
            }

            // Because of the initial _lastHalfFilterLength, calls 1 to SampleDelay return NaN, and
            // call SampleDelay + 1 is the first to return a value (half-length 0).
            if (halfFiltLenInt < 0)
            {
                return double.NaN;
            }

            // With SampleDelay 3 and half-length 1, reversed indices 2 to 4 are averaged around
            // the sample 3 steps old.
            var filtValue = CalculateMean(halfFiltLenInt, sampleDelay);

            if (!double.IsNegativeInfinity(wantedFiltData))
            {
                _filtLength.Add(halfFiltLenInt);
                var tmp = Math.Abs(_wantedFiltData.Reverse().ToArray()[parameters.SampleDelay] - filtValue);
            }

            _priorFilteredData = filtValue;
            // When the window has collapsed to the raw sample and more than two samples have
            // passed beyond the delay, the anchor becomes a 5-point mean. This keeps the next
            // error fit from being pinned to one point.
            if (halfFiltLenInt < 1 & ((time - StartTime) / sampleTime) - sampleDelay > 2)
            {
                _priorFilteredData = CalculateMean(2, sampleDelay);
            }

            return filtValue;
        }
        private double CalculateHalfFiltLength(Parameters parameters, int maxFilterLength, int slowCentreSlopeBeforeFiltPos, int possibleFiltLenToUse, int fastHalfWindowSize, int fastCentreSlopeBeforeFiltPos)
        {
            var sampleTime = parameters.SampleTime;
            var sampleDelay = parameters.SampleDelay;

            var slowHalfWindowSize = Math.Min(slowCentreSlopeBeforeFiltPos, possibleFiltLenToUse);
            var slowMaxAbsSlopeWithoutExtraLength = EstimateMaxSlope(_slowSlopeBuffer, slowCentreSlopeBeforeFiltPos, slowHalfWindowSize);

            var extraLengthFast = 0;
            // During start-up the fast window is widened by its own half window.
            if (fastHalfWindowSize + sampleDelay - NoOfSamplesAdded > 0)
            {
                extraLengthFast = fastHalfWindowSize;
            }

            var fastHalfWindowSize2 = Math.Min(fastCentreSlopeBeforeFiltPos, possibleFiltLenToUse + extraLengthFast);
            var fastMaxAbsSlopeWithoutExtraLength = EstimateMaxSlope(_fastSlopeBuffer, fastCentreSlopeBeforeFiltPos, fastHalfWindowSize2);

            var estimatedSlowSlope = slowMaxAbsSlopeWithoutExtraLength / sampleTime;
            var estimatedFastSlope = fastMaxAbsSlopeWithoutExtraLength / sampleTime;
            var estimatedFastSlopeThresholdFast = EstimateFastSlope(parameters, fastCentreSlopeBeforeFiltPos, slowCentreSlopeBeforeFiltPos, sampleTime);

            // A slope equal to the threshold gives SampleDelay. Each excess of SampleDelay * ln2 /
            // FilterLenRateFast halves the length; for example, SampleDelay 10, rate 1 and an
            // excess of about 6.93 give 5. Slopes below the threshold exceed SampleDelay and are
            // clamped by maxFilterLength.
            var filterLength = sampleDelay * Math.Exp(-(Math.Abs(estimatedFastSlope) - estimatedFastSlopeThresholdFast) * parameters.FilterLenRateFast / sampleDelay);
            var halfFiltLenMinUseMaxFilterLength = Round(Math.Min(Math.Max(filterLength, 0), maxFilterLength));

            filterLength = sampleDelay * Math.Exp(-(Math.Abs(estimatedSlowSlope) - parameters.SlopeThresholdSlow) * parameters.FilterLenRateSlow / sampleDelay);
            // The fast length is floored at 0 and the slow one at MinLastHalfFiltLenSlow, and the
            // shorter of the two wins.
            return Math.Min(halfFiltLenMinUseMaxFilterLength, Round(Math.Min(Math.Max(filterLength, parameters.MinLastHalfFiltLenSlow), maxFilterLength)));
        }

        private double LimitHalfFiltLenBasedOnStepLength(double halfFiltLen, int increaseStepFiltLen)
        {
            var lastHalfFilterLength = _lastHalfFilterLength;
            _lastHalfFilterLength = halfFiltLen;
            // For example, a previous value of 4 caps a new value of 7 at 5 and lifts a new value
            // of 1 to 3. The stored value follows the limited one.
            if (halfFiltLen > lastHalfFilterLength + increaseStepFiltLen)
            {
                halfFiltLen = lastHalfFilterLength + increaseStepFiltLen;
                _lastHalfFilterLength = halfFiltLen;
            }
            if (halfFiltLen < lastHalfFilterLength - increaseStepFiltLen)
            {
                halfFiltLen = lastHalfFilterLength - increaseStepFiltLen;
                _lastHalfFilterLength = halfFiltLen;
            }

            return halfFiltLen;
        }

        private double LimitHalfFiltLenBasedOnLinearError(Parameters parameters, double time, int maxFilterLength, int possibleFiltLenToUse, int extraLength, double halfFiltLen)
        {
            var sampleTime = parameters.SampleTime;
            var sampleDelay = parameters.SampleDelay;

            // The error window is the smallest of these limits, including how many samples have
            // passed beyond the delay since StartTime.
            var windowSizeToTestForError = new[] { sampleDelay, possibleFiltLenToUse + extraLength,
                parameters.MinLastHalfFiltLenSlow + extraLength, Math.Max(0, ((time - StartTime) / sampleTime) - sampleDelay), maxFilterLength };

            var minWindowSizeToTestForError = windowSizeToTestForError.Min();
            var mse = CalculateLinearError(Round(minWindowSizeToTestForError), sampleDelay);
            // Running maximum, which the caller reads and resets between windows.
            MaxShortFilterLengthThreshold = Math.Max(parameters.ShortFilterThresholdFac * mse, MaxShortFilterLengthThreshold);
            var shortFilterLenThresholdToUse = parameters.ShortFilterLenThreshold;
            // A non-positive parameter means the running maximum is used instead.
            if (parameters.ShortFilterLenThreshold <= 0)
            {
                shortFilterLenThresholdToUse = MaxShortFilterLengthThreshold;
            }
            // When the error is at or below the threshold, the full window minus extraLength is
            // used. Each 1 / ShortFilterLenFac of error above the threshold divides it by e.
            var restrainSize = (minWindowSizeToTestForError - extraLength) * Math.Min(1.0, Math.Exp(-(mse - shortFilterLenThresholdToUse) * parameters.ShortFilterLenFac));
            // This can only raise halfFiltLen, and never above maxFilterLength.
            halfFiltLen = Math.Min(maxFilterLength, Math.Max(halfFiltLen, restrainSize));
            return halfFiltLen;
        }

        private double EstimateFastSlope(Parameters parameters, int fastCentreSlopeBeforeFiltPos, int slowCentreSlopeBeforeFiltPos, double sampleTime)
        {
            // Derived from the gap between the fast and slow slopes at the output sample, scaled
            // to per-time units.
            var thresholdFastValue = parameters.EstimatedFastSlopeFac * Math.Abs(_fastSlopeBuffer.Reverse().ToArray()[fastCentreSlopeBeforeFiltPos] - _slowSlopeBuffer.Reverse().ToArray()[slowCentreSlopeBeforeFiltPos]) / sampleTime;

            MaxSlopeThresholdFast = Math.Max(thresholdFastValue, MaxSlopeThresholdFast);
            var thresholdFastToUse = MaxSlopeThresholdFast;
            // A positive parameter overrides the running maximum.
            if (parameters.SlopeThresholdFast > 0)
            {
                thresholdFastToUse = parameters.SlopeThresholdFast;
            }

            return thresholdFastToUse;
        }

        /// <summary>
        /// Leaves the queue holding exactly _bufferLength items by dropping the oldest ones; a
        /// short queue is first padded with zeros at the newest end.
        /// </summary>
        private void Dequeue(Queue<double> queue, Parameters parameters)
        {
            for (var j = queue.Count; j <= _bufferLength; j++)
            {
                queue.Enqueue(0);
            }

            for (var j = _bufferLength; j <= queue.Count; j++)
            {
                queue.Dequeue();
            }
        }

        public static int Round(double value)
        {
            // Halves round away from zero: 2.5 gives 3 and -2.5 gives -3.
            return (int)Math.Round(value, MidpointRounding.AwayFromZero);
        }

        private double EstimateMaxSlope(Queue<double> slopeBuffer, int centrePos, int windowSize)
        {
            if (windowSize == 0)
            {
                return 0;
            }

            // The window stays inside the buffer because callers pass a windowSize no larger than
            // centrePos.
            var offset = centrePos - windowSize;
            var buffer = slopeBuffer.Reverse().ToArray();
            var max = double.MinValue;
            for (var j = offset; j <= centrePos + windowSize; j++)
            {
                max = Math.Max(max, Math.Abs(buffer[j]));
            }

            return max;
        }

        /// <summary>
        /// We don´t calculate slope explicitly. Instead we calculate the slope when it is needed.
        /// </summary>
        /// <returns>Returns slope in shifted data (centered on zero) at centre position of the buffer</returns>
        private double CalculateSlope(int windowSize, int offset = 0)
        {
            if (windowSize == 0)
            {
                return 0;
            }

            var xArray = CreateAndFillWithIncreasingNumbers(windowSize);
            // The data are reversed, newest first, so the regression slope runs backwards in time
            // and is negated on return.
            var buffer = _dataBuffer.Reverse().ToList();
            var windowSize2 = Math.Min(windowSize * 2 + 1, buffer.Count);
            var yArray = buffer.GetRange(offset, windowSize2).ToArray();

            return -Slope(xArray, yArray);
        }

        private double Slope(double[] x, double[] y)
        {
            var linearRegression = new LinearRegression.LinearRegression(x, y);
            if (linearRegression.Slope == null)
            {
                return 0;
            }

            return linearRegression.Slope.Value;

        }

        private double CalculateMean(int windowSize, int offset = 0)
        {
            var buffer = _dataBuffer.Reverse().ToList();
            // The start index puts the window's centre at the given offset.
            offset = Math.Max(0, offset - windowSize);
            var windowSize2 = Math.Min(windowSize * 2 + 1, buffer.Count);

            return buffer.GetRange(offset, windowSize2).ToArray().Average();
        }

        private double CalculateLinearError(int windowSize, int offset = 0)
        {
            if (windowSize == 0)
            {
                return 0;
            }

            var xArray = CreateAndFillWithIncreasingNumbers(windowSize);
            var buffer = _dataBuffer.Reverse().ToList();
            offset = Math.Max(0, offset - windowSize);
            var windowSize2 = Math.Min(windowSize * 2 + 1, buffer.Count);
            var yArray = buffer.GetRange(offset, windowSize2).ToArray();
            var a = Slope(xArray, yArray);

            double b;
            // Without a prior output, the line passes through the first window point; otherwise it
            // is anchored to the previous filtered value.
            if (double.IsNaN(_priorFilteredData) || xArray.Length <= 1)
            {
                b = yArray[0] - a * xArray[0];
            }
            else
            {
                b = _priorFilteredData - a * xArray[windowSize + 1];
            }

            var err = 0d;
            for (var i = 0; i < yArray.Length; i++)
            {
                var errorval1 = (yArray[i] - a * xArray[i]) - b;
                err += errorval1 * errorval1;
            }

            // Root-mean-square residual of the window about the line.
            return Math.Sqrt(err / yArray.Length);
        }

        private static double[] CreateAndFillWithIncreasingNumbers(int windowSize)
        {
            // windowSize 2 gives 1, 2, 3, 4, 5.
            var xArray = new double[2 * windowSize + 1];
            for (var i = 1; i <= xArray.Length; i++)
                xArray[i - 1] = i;
            return xArray;
        }
    }
}
