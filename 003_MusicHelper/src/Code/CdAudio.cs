using System;
using System.Runtime.InteropServices;
using System.Text;

namespace MusicHelper.Code
{
    /// <summary>
    /// The program's CD audio player: the CD in the drive through the MCI cdaudio device of winmm
    /// (mciSendString), opened once on first use. Times are whole seconds within a track.
    /// </summary>
    public static class CdAudio
    {
        private const string Alias = "musichelpercd";
        private static readonly object sync = new object();
        private static bool opened;

        [DllImport("winmm.dll")]
        private static extern int mciSendString(string command, StringBuilder returnValue, int returnLength, IntPtr callback);

        /// <summary>
        /// Sends a command ({0} stands for the device) and returns the reply, or null when the device
        /// refuses it.
        /// </summary>
        private static string Send(string command)
        {
            lock (sync)
            {
                if (!opened)
                {
                    if (Mci("open cdaudio alias " + Alias + " shareable") == null)
                    {
                        return null;
                    }
                    opened = true;
                    Mci("set " + Alias + " time format milliseconds");
                }
                return Mci(string.Format(command, Alias));
            }
        }

        private static string Mci(string command)
        {
            StringBuilder reply = new StringBuilder(128);
            return mciSendString(command, reply, reply.Capacity, IntPtr.Zero) == 0 ? reply.ToString() : null;
        }

        private static int Number(string reply, int fallback)
        {
            int value;
            return int.TryParse(reply, out value) ? value : fallback;
        }

        public static bool MediaPresent()
        {
            return Send("status {0} media present") == "true";
        }

        public static int TrackCount()
        {
            return MediaPresent() ? Number(Send("status {0} number of tracks"), 0) : 0;
        }

        /// <summary>
        /// The track's length in whole seconds, -1 without a disc or such a track.
        /// </summary>
        public static int TrackLength(int track)
        {
            int length = Number(Send("status {0} length track " + track), -1);
            return length < 0 ? -1 : length / 1000;
        }

        /// <summary>
        /// Plays the track from fromSeconds to toSeconds within it (at most to its end); false when
        /// the device refuses (no disc, no such track, an empty section).
        /// </summary>
        public static bool Play(int track, int fromSeconds, int toSeconds)
        {
            if (!MediaPresent())
            {
                return false;
            }
            int start = Number(Send("status {0} position track " + track), -1);
            int length = Number(Send("status {0} length track " + track), -1);
            if (start < 0 || length < 0 || fromSeconds < 0 || fromSeconds * 1000 >= length || toSeconds <= fromSeconds)
            {
                return false;
            }
            int to = start + Math.Min(toSeconds * 1000, length);
            return Send("play {0} from " + (start + fromSeconds * 1000) + " to " + to) != null;
        }

        public static void Stop()
        {
            Send("stop {0}");
        }

        public static bool IsPlaying()
        {
            return Send("status {0} mode") == "playing";
        }

        /// <summary>
        /// The position in whole seconds within the current track, 0 without a disc.
        /// </summary>
        public static int Position()
        {
            int track = Number(Send("status {0} current track"), 0);
            int position = Number(Send("status {0} position"), -1);
            int start = track < 1 ? -1 : Number(Send("status {0} position track " + track), -1);
            return position < 0 || start < 0 ? 0 : (position - start) / 1000;
        }
    }
}
