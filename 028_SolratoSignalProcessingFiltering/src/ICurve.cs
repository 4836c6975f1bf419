namespace Solrato.SignalProcessing.Filtering
{
	/// <summary>
	/// Offset time shifts reported x-values; ResetLastX makes the current last valid x read as 0.
	/// </summary>
	public interface ICurve
	{
		/// <summary>
		///     Returns the last valid x-value.
		/// </summary>
		/// <param name="lastX">Last valid x-value.</param>
		/// <returns>True if there are valid values.</returns>
		bool GetValidLastX(ref float lastX);

		/// <summary>
		///     Resets the OffsetTime, so that last valid x-value will return 0.
		/// </summary>
		void ResetLastX();

		/// <summary>
		///     Sets the OffsetTime.
		/// </summary>
		/// <param name="offset"></param>
		void SetOffsetTime(int offset);
	}
}
