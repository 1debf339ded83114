// Stand-in for System.Speech.Synthesis (not in Mono): speaks through Debian's espeak-ng on the default audio output.
// Only the members that CommunicatorII calls.
using System;
using System.Diagnostics;
using System.Threading.Tasks;

namespace System.Speech.Synthesis
{
    public enum VoiceGender { NotSet, Male, Female, Neutral }

    public class SpeakCompletedEventArgs : EventArgs
    {
        public SpeakCompletedEventArgs(Exception error, bool cancelled) { Error = error; Cancelled = cancelled; }
        public Exception Error { get; }
        public bool Cancelled { get; }
    }

    public class SpeechSynthesizer : IDisposable
    {
        /// <summary>The program that speaks; a test or a run may point it elsewhere (ESPEAK environment variable).</summary>
        public static string Program = Environment.GetEnvironmentVariable("ESPEAK") ?? "espeak-ng";
        private readonly object _sync = new object();
        private Process _process;
        private VoiceGender _gender = VoiceGender.NotSet;

        /// <summary>-10 .. 10, as System.Speech has it.</summary>
        public int Rate { get; set; }
        /// <summary>0 .. 100.</summary>
        public int Volume { get; set; } = 100;

        public event EventHandler<SpeakCompletedEventArgs> SpeakCompleted;

        public void SelectVoiceByHints(VoiceGender gender) { _gender = gender; }

        private string Arguments(string text)
        {
            int wordsPerMinute = 175 + Math.Max(-10, Math.Min(10, Rate)) * 15;
            int amplitude = Math.Max(0, Math.Min(100, Volume)) * 2;
            string voice = _gender == VoiceGender.Female ? " -v en+f3" : string.Empty;
            return "-s " + wordsPerMinute + " -a " + amplitude + voice + " \"" + text.Replace("\"", " ") + "\"";
        }

        public void Speak(string text)
        {
            Exception error = null;
            bool cancelled = false;
            try
            {
                var process = Process.Start(new ProcessStartInfo(Program, Arguments(text)) { UseShellExecute = false });
                lock (_sync) _process = process;
                process.WaitForExit();
                cancelled = process.ExitCode != 0 && _process == null;
                if (process.ExitCode != 0 && !cancelled) error = new InvalidOperationException(Program + " exited with " + process.ExitCode);
            }
            catch (Exception e)
            {
                error = e;
            }
            lock (_sync) _process = null;
            SpeakCompleted?.Invoke(this, new SpeakCompletedEventArgs(error, cancelled));
        }

        public void SpeakAsync(string text)
        {
            Task.Run(() => Speak(text));
        }

        public void SpeakAsyncCancelAll()
        {
            lock (_sync)
            {
                var process = _process;
                _process = null;
                try { if (process != null && !process.HasExited) process.Kill(); } catch (InvalidOperationException) { }
            }
        }

        public void Dispose() { SpeakAsyncCancelAll(); }
    }
}
