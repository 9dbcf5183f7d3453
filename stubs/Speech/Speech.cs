// Stand-in for Microsoft.CognitiveServices.Speech (the Azure speech SDK), as 004/AzureServices.vb uses it. A microphone and the
// speech service are not rebuilt: the recognizer "hears" the lines of the UTF-8 text file named by the environment variable
// SPEECH_STANDIN_INPUT (each line raises Recognizing, then Recognized, in order, on a background thread; then the session stops),
// and the synthesizer appends each text it speaks, as one line, to the file named by SPEECH_STANDIN_OUTPUT.
using System;
using System.IO;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.CognitiveServices.Speech.Audio;

namespace Microsoft.CognitiveServices.Speech
{
    public enum ResultReason
    {
        NoMatch = 0,
        RecognizingSpeech = 2,
        RecognizedSpeech = 3,
        SynthesizingAudioCompleted = 10
    }

    public partial class SpeechConfig
    {
        public string SubscriptionKey { get; private set; }
        public string Region { get; private set; }
        public string SpeechRecognitionLanguage { get; set; }
        public string SpeechSynthesisLanguage { get; set; }
        public bool Dictation { get; private set; }

        public static SpeechConfig FromSubscription(string subscriptionKey, string region)
        {
            return new SpeechConfig { SubscriptionKey = subscriptionKey, Region = region };
        }

        public void EnableDictation() { Dictation = true; }
    }

    public partial class SpeechRecognitionResult
    {
        public SpeechRecognitionResult(ResultReason reason, string text) { Reason = reason; Text = text; }
        public ResultReason Reason { get; }
        public string Text { get; }
    }

    public partial class SessionEventArgs : EventArgs { }

    public partial class SpeechRecognitionEventArgs : SessionEventArgs
    {
        public SpeechRecognitionEventArgs(SpeechRecognitionResult result) { Result = result; }
        public SpeechRecognitionResult Result { get; }
    }

    /// <summary>Continuous recognition over the lines of the file named by SPEECH_STANDIN_INPUT.</summary>
    public partial class SpeechRecognizer
    {
        private volatile bool stopping;
        private Task session;
        private int sessionThread;

        public SpeechRecognizer(SpeechConfig speechConfig, AudioConfig audioConfig) { Config = speechConfig; }

        public SpeechConfig Config { get; }
        public event EventHandler<SpeechRecognitionEventArgs> Recognizing;
        public event EventHandler<SpeechRecognitionEventArgs> Recognized;
        public event EventHandler<SessionEventArgs> SessionStarted;
        public event EventHandler<SessionEventArgs> SessionStopped;

        public Task StartContinuousRecognitionAsync()
        {
            if (session != null && !session.IsCompleted) return Task.CompletedTask;
            stopping = false;
            session = Task.Factory.StartNew(Listen, CancellationToken.None, TaskCreationOptions.LongRunning, TaskScheduler.Default);
            return Task.CompletedTask;
        }

        public Task StopContinuousRecognitionAsync()
        {
            stopping = true;
            // A handler that stops the session from inside an event must not wait for itself.
            if (session == null || Thread.CurrentThread.ManagedThreadId == sessionThread) return Task.CompletedTask;
            return session;
        }

        private void Listen()
        {
            sessionThread = Thread.CurrentThread.ManagedThreadId;
            try
            {
                SessionStarted?.Invoke(this, new SessionEventArgs());
                var input = Environment.GetEnvironmentVariable("SPEECH_STANDIN_INPUT");
                if (string.IsNullOrEmpty(input) || !File.Exists(input)) return;
                foreach (var line in File.ReadLines(input, Encoding.UTF8))
                {
                    if (stopping) break;
                    Recognizing?.Invoke(this, new SpeechRecognitionEventArgs(new SpeechRecognitionResult(ResultReason.RecognizingSpeech, line)));
                    if (stopping) break;
                    Recognized?.Invoke(this, new SpeechRecognitionEventArgs(new SpeechRecognitionResult(ResultReason.RecognizedSpeech, line)));
                }
            }
            finally
            {
                sessionThread = 0;
                SessionStopped?.Invoke(this, new SessionEventArgs());
            }
        }
    }

    public partial class SpeechSynthesisResult
    {
        public SpeechSynthesisResult(ResultReason reason) { Reason = reason; }
        public ResultReason Reason { get; }
    }

    /// <summary>Speaks by appending the text to the file named by SPEECH_STANDIN_OUTPUT.</summary>
    public partial class SpeechSynthesizer
    {
        private static readonly object Gate = new object();

        public SpeechSynthesizer(SpeechConfig speechConfig, AudioConfig audioConfig) { Config = speechConfig; }

        public SpeechConfig Config { get; }

        public Task<SpeechSynthesisResult> StartSpeakingTextAsync(string text)
        {
            var output = Environment.GetEnvironmentVariable("SPEECH_STANDIN_OUTPUT");
            if (!string.IsNullOrEmpty(output))
                lock (Gate) File.AppendAllText(output, text + Environment.NewLine, new UTF8Encoding(false));
            return Task.FromResult(new SpeechSynthesisResult(ResultReason.SynthesizingAudioCompleted));
        }

        public Task StopSpeakingAsync() { return Task.CompletedTask; }
    }
}

namespace Microsoft.CognitiveServices.Speech.Audio
{
    /// <summary>Which device a recognizer listens to or a synthesizer speaks on (the files above stand in for both).</summary>
    public partial class AudioConfig
    {
        private AudioConfig(string device) { Device = device; }
        public string Device { get; }
        public static AudioConfig FromDefaultMicrophoneInput() { return new AudioConfig("microphone"); }
        public static AudioConfig FromDefaultSpeakerOutput() { return new AudioConfig("speaker"); }
    }
}
