using System;

namespace Solrato.SignalProcessing.Filtering
{
	/// <summary>
	///     Exception type for the Signal processing code. Fills in the type of exception and a description that will be
	///     by default be the type of exception.
	/// </summary>
	public class SignalProcessingException : Exception
	{
		/// <summary>
		/// Type stays at its default and Arguments stays null when the exception-only constructor
		/// is used.
		/// </summary>
		private SignalProcessingExceptionType _type;
		private string[] _arguments;

		/// <value>Gets the type of exception thrown.</value>
		public SignalProcessingExceptionType Type => _type;

		/// <value>Gets string arguments.</value>
		public string[] Arguments => _arguments;

		/// <summary>
		///     Constructor that sets the type and the message for the exception to the signal processing type
		/// </summary>
		/// <param name="type">The type of exception being thrown.</param>
		public SignalProcessingException(SignalProcessingExceptionType type) : base(type.ToString())
		{
			_type = type;
		}

		/// <summary>
		///     Constructor that sets the type and the message for the exception to the signal processing type
		/// </summary>
		/// <param name="type">The type of exception being thrown.</param>
		/// <param name="exception">The exception to be thrown.</param>
		public SignalProcessingException(SignalProcessingExceptionType type, Exception exception) :
			base(type.ToString(), exception)
		{
			_type = type;
		}

		/// <summary>
		///     Constructor,
		/// </summary>
		/// <param name="exception">The exception to be thrown.</param>
		public SignalProcessingException(Exception exception) :
			base(exception.Message, exception)
		{
		}

		/// <summary>
		///     Allow logging to include a code, used when more cases are known.
		/// </summary>
		/// <param name="type"></param>
		/// <param name="arguments"></param>
		public SignalProcessingException(SignalProcessingExceptionType type, string[] arguments)
			: base(type.ToString())
		{
			_type = type;
			_arguments = arguments;
		}

		/// <summary>
		///     Handles the case when an exception is caught and we know the code.
		/// </summary>
		/// <param name="type"></param>
		/// <param name="arguments"></param>
		/// <param name="exception"></param>
		public SignalProcessingException(SignalProcessingExceptionType type, string[] arguments, Exception exception)
			: base(exception.Message, exception)
		{
			_type = type;
			_arguments = arguments;
		}
	}

	/// <summary>
	///     Types of exceptions that are thrown in the signal processing
	/// </summary>
	public enum SignalProcessingExceptionType
	{
		/// <summary>
		///     Problem in flushing, exception is thrown to ease debugging
		/// </summary>
		FlushCalledNoDataAdded,

		BadInData,
		WrongSampleFrequency,
		ReuseOfCurve,
		MatlabException
	}
}
