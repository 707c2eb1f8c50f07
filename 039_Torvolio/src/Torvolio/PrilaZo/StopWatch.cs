using System;
using System.Security;
using System.Threading;
using System.Runtime.InteropServices;

namespace Torvolio.PrilaZo {
	/// <summary>
	/// Provides a set of methods and properties that you can use to 
	/// accurately measure elapsed time.
	/// </summary>
	/// <remarks>
	/// The <see cref="StopWatch"/> measures elapsed time by counting timer
	/// 	ticks in the underlying timer mechanism. If the installed hardware and
	/// 	operating system support a high-resolution performance counter, then
	/// 	the <see cref="StopWatch"/> class uses that counter to measure elapsed time.
	/// 	Otherwise, the <see cref="StopWatch"/> class uses the system timer to measure
	/// 	elapsed time. Use the <see cref="IsHighResolution"/> field to determine
	/// 	whether the <see cref="StopWatch"/> class uses a high-resolution performance counter
	/// 	or the system timer. 
	/// 	
	/// Use the <see cref="StartNew"/> method to create and start a new <see cref="StopWatch"/>, 
	///  or create a new instance of a <see cref="StopWatch"/> and then 
	/// 	call its <see cref="Start"/> method. You can stop the time interval measurement by calling
	/// 	the <see cref="Stop"/> method. Upon a call to the <see cref="Start"/> method, the Elapsed
	/// 	time that is measured starts at 0 and continues until you call <see cref="Stop" />. 
	/// 	This method may be called multiple times, cumulatively measuring the total elapsed time of
	/// 	all the intervals.
	/// 	
	/// Use the <see cref="Frequency"/> field to determine the resolution of the high-resolution
	/// 	performance counter, if one exists.
	/// 	
	/// The <see cref="GetTimestamp"/> method and the <see cref="ElapsedTicks"/> property allow you to perform 
	/// 	more sophisticated manipulations by exposing the underlying performance counter results.
	/// 	The static method and all static fields of the <see cref="StopWatch"/>
	/// 	class are thread-safe. However, the instance methods of the <see cref="StopWatch"/> are not guaranteed to be
	///		thread-safe.
	/// </remarks>
	[SuppressUnmanagedCodeSecurity()]
	public sealed class StopWatch {
		/// <summary>
		/// Both fields are readonly and are set once in the static constructor, before any instance
		/// exists.
		/// </summary>
		public static readonly long Frequency = 0;
		public static readonly bool IsHighResolution = false;
		private long elapsed;
		private bool isRunning;
		private long startTimeStamp;

		// constructor required to initialize static fields
		// don't remove
		static StopWatch() {
			// handle extremely rare exception
			if (false == QueryPerformanceFrequency(out Frequency)) {
				// Without a performance counter, timestamps are DateTime ticks (10,000,000 per
				// second), so raw ticks need no conversion.
				IsHighResolution = false;
				Frequency = TimeSpan.TicksPerSecond;
				tickFrequency = 1;
			}
			else {
				IsHighResolution = true;
				tickFrequency = TimeSpan.TicksPerSecond;
				// Double division converts counter ticks to DateTime ticks. For example, with
				// Frequency 3,000,000 the factor is about 3.333, so 3,000,000 counter ticks give
				// 10,000,000 DateTime ticks, which is 1 s.
				tickFrequency /= Frequency;
			}
		}

		public StopWatch() {
			Reset();
		}

		[DllImport("kernel32.dll")]
		private static extern bool QueryPerformanceFrequency(out long lpFrequency);

		[DllImport("kernel32.dll")]
		private static extern bool QueryPerformanceCounter(out long lpPerformanceCount);

		private long GetElapsedDateTimeTicks() {
			long rawTicks = GetRawElapsedTicks();
			if (IsHighResolution) {
				// convert high resolution perf counter to DateTime ticks
				long dateTimeTicks = (long)(rawTicks * tickFrequency);
				return dateTimeTicks;
			}
			return rawTicks;
		}

		private long GetRawElapsedTicks() {
			// Holds the sum of all completed Start/Stop intervals. A running interval is added on
			// top without being stored.
			long ticks = elapsed;
			if (isRunning) {
				// if running, add on the current time
				long currentTimeStamp = GetTimestamp();
				long elapsedUntilNow = currentTimeStamp - startTimeStamp;
				ticks += elapsedUntilNow;
			}
			return ticks;
		}

		/// <summary>
		/// Gets the current number of ticks in the timer mechanism. 
		/// 
		/// <para>
		/// If a high-resolution performance counter exists on the
		/// 	system, this method returns the high-resolution performance counter value; 
		/// 	otherwise, it returns the system timer tick count.
		/// </para>
		/// </summary>
		/// <returns>A long integer representing the tick counter value of the underlying
		/// timer mechanism.</returns>
		public static long GetTimestamp() {
			if (IsHighResolution) {
				long timestamp = 0;
				// Sleep(0) yields the rest of the time slice before the counter is read.
				Thread.Sleep(0);
				QueryPerformanceCounter(out timestamp);
				return timestamp;
			}
			else {
				return DateTime.UtcNow.Ticks;
			}
		}

		/// <summary>
		/// Stops time interval measurement and resets the elapsed time to zero.
		/// </summary>
		public void Reset() {
			elapsed = 0;
			isRunning = false;
			startTimeStamp = 0;
		}

		/// <summary>
		/// Starts, or resumes, measuring elapsed time for an interval.
		/// </summary>
		public void Start() {
			// Calling Start while running is a no-op and does not restart the interval.
			if (false == isRunning) {
				startTimeStamp = GetTimestamp();
				isRunning = true;
			}
		}

		/// <summary>
		/// Initializes a new <see cref="StopWatch"/> instance, sets the elapsed
		/// time property to zero, and starts measuring elapsed time.
		/// </summary>
		/// <returns>A <see cref="StopWatch"/> that has just begun measuring elapsed time.</returns>
		public static StopWatch StartNew() {
			StopWatch s = new StopWatch();
			s.Start();
			return s;
		}

		/// <summary>
		/// Stops measuring elapsed time for an interval.
		/// </summary>
		public void Stop() {
			if (isRunning) {
				long currentTimeStamp = GetTimestamp();
				// The interval is measured in raw timer units and only converted when read.
				long elapsedTimestamp = currentTimeStamp - startTimeStamp;
				elapsed += elapsedTimestamp;
				isRunning = false;
			}
		}

		// replaces RefreshFrequency
		private static readonly double tickFrequency;


		/// <summary>
		/// Gets the total elapsed time measured by the current instance.
		/// </summary>
		/// <value>
		/// A read-only <see cref="TimeSpan"/> representing the total elapsed time measured by the current instance.
		/// </value>
		public TimeSpan Elapsed {
			get { return new TimeSpan(GetElapsedDateTimeTicks()); }
		}

		/// <summary>
		/// Gets the total elapsed time measured by the current instance, in milliseconds.
		/// </summary>
		/// <value>
		/// A read-only long integer representing the total number of milliseconds measured
		/// by the current instance.
		/// </value>
		public long ElapsedMilliseconds {
			// Integer division truncates. For example, 15,999 DateTime ticks gives 1 ms.
			get { return GetElapsedDateTimeTicks() / TimeSpan.TicksPerMillisecond; }
		}

		/// <summary>
		/// Gets the total elapsed time measured by the current instance, in timer ticks.
		/// </summary>
		/// <value>
		/// A read-only long integer representing the total number of timer ticks measured
		/// by the current instance.
		/// </value>
		public long ElapsedTicks {
			// Returns raw timer units, so divide by Frequency to get seconds.
			get { return GetRawElapsedTicks(); }
		}

		/// <summary>
		/// Gets a value indicating whether the <see cref="StopWatch"/> timer is
		/// running.
		/// </summary>
		/// <value>
		/// <c>true</c> if the <see cref="StopWatch"/> instance is currently
		/// running and measuring elapsed time for an interval; otherwise, <c>false</c>.
		/// </value>
		public bool IsRunning {
			get { return isRunning; }
		}



	}

}
