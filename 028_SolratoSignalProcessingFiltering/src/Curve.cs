using System;

namespace Solrato.SignalProcessing.Filtering
{
    public abstract class Curve : IDisposable, ICurve
    {
        /// <summary>
        /// LastX sits at this sentinel until a chunk has been filtered or an offset set, so any
        /// real time must stay above it.
        /// </summary>
        protected const float MinPossibleTime = -1e9F;   // Must be << -SampleTime in all situations

        /// <summary>
        /// Differance beteeween first and last x value in an array arranged by 1000Hz (1kHz, DeltaX =1ms).
        /// If the x values normaly proved by "normal" delta time (DeltaX = 10 ms) this DeltaX value must
        /// be the difference between those x values.
        /// </summary>
        public virtual int DeltaX
        {
            get;
            set;
        }

        protected bool DisposedValue;
        protected float LastX;


        public Curve()
        {
            ResetLastX();
        }

        /// <summary>
        /// Returns whether the LastX variable has been used.
        /// </summary>
        /// <returns></returns>
        public bool GetValidLastX(ref float lastX)
        {
            // The negated comparison also treats NaN as unused, leaving the caller's default
            // untouched.
            if (!(LastX > MinPossibleTime))
            {
                return false;
            }

            lastX = LastX;
            return true;
        }

        public void ResetLastX()
        {
            LastX = MinPossibleTime;
        }

        /// <summary>
        /// Set the last x-time based on an external time offset.
        /// </summary>
        /// <param name="offset">Starting time in milliseconds</param>
        public void SetOffsetTime(int offset)
        {
            // Offset is given in ms and LastX is kept in seconds, so 2500 becomes 2.5.
            LastX = offset * 0.001f;
        }


        protected virtual void Dispose(bool disposing)
        {
            if (!DisposedValue)
            {
            }

            DisposedValue = true;
        }

        public void Dispose()
        {
            // Do not change this code. Put cleanup code in Dispose( disposing As Boolean) above.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// X values continue after lastX in steps of DeltaX ms, so lastX 0 with DeltaX 10 and three
        /// samples gives 0.01, 0.02, 0.03.
        /// </summary>
        protected float[] CreateXArray(float lastX, double[] yArray)
        {
            if (yArray == null)
            {
                return null;
            }
            var xArray = new float[yArray.Length];
            // The index starts at 1 so that the first x lies one step after lastX and never
            // repeats it.
            for (int i = 1; i <= xArray.Length; i++)
                xArray[i-1] = lastX + 0.001f * DeltaX * i;

            return xArray;
        }
    }
}
