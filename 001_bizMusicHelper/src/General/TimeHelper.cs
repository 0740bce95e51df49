using System;

namespace bizMusicHelper.General
{
	/// <summary>
	/// Track positions and lengths are kept as "mm:ss" text; this turns them into seconds and back.
	/// </summary>
	public class TimeHelper
	{
		/// <summary>
		/// "mm:ss" (minutes of any length, seconds below 60) to seconds; -1 when the text is no
		/// such time.
		/// </summary>
		public static int ToSeconds(string time)
		{
			string[] parts = (time ?? "").Trim().Split(':');
			int minutes, seconds;
			if(parts.Length != 2 || parts[1].Length != 2
				|| !int.TryParse(parts[0], out minutes) || !int.TryParse(parts[1], out seconds)
				|| minutes < 0 || seconds < 0 || seconds > 59)
			{
				return -1;
			}
			return minutes * 60 + seconds;
		}
		public static string ToTime(int seconds)
		{
			return (seconds / 60).ToString("00") + ":" + (seconds % 60).ToString("00");
		}
	}
}
