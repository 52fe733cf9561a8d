// Stand-in for XNA Game Studio 3.1 (Microsoft.Xna.Framework.Audio): the XACT files are opened and
// cues keep their state, but no sound is made.
using System.IO;

namespace Microsoft.Xna.Framework.Audio
{
    /// <summary>
    /// Stubs in this file mostly copy the XNA classes; only the stop behaviour below differs in a
    /// way worth noting.
    /// </summary>
    public enum AudioStopOptions { AsAuthored, Immediate }

    public class AudioEngine
    {
        public AudioEngine(string settingsFile) { File.ReadAllBytes(settingsFile); }

        public void Update() { }
    }

    public class WaveBank
    {
        public WaveBank(AudioEngine audioEngine, string nonStreamingWaveBankFilename) { File.ReadAllBytes(nonStreamingWaveBankFilename); }
    }

    public class SoundBank
    {
        public SoundBank(AudioEngine audioEngine, string filename) { File.ReadAllBytes(filename); }

        /// <summary>A new cue each call.</summary>
        public Cue GetCue(string name) { return new Cue(); }

        public void PlayCue(string name) { GetCue(name).Play(); }
    }

    public class Cue
    {
        public bool IsPlaying { get; private set; }
        public bool IsPaused { get; private set; }
        public bool IsStopped { get; private set; }

        public void Play() { IsPlaying = true; }

        public void Pause()
        {
            if (IsPlaying) IsPaused = true;
        }

        public void Resume() { IsPaused = false; }

        /// <summary>
        /// Both options stop the cue at once here, since the options are ignored; in XNA,
        /// AsAuthored lets the cue play out its authored stop, such as a fade.
        /// </summary>
        public void Stop(AudioStopOptions options)
        {
            IsPlaying = IsPaused = false;
            IsStopped = true;
        }

        public void Apply3D(AudioListener listener, AudioEmitter emitter) { }
        public void SetVariable(string name, float value) { }
    }

    public class AudioEmitter
    {
        public Vector3 Forward { get; set; }
        public Vector3 Position { get; set; }
        public Vector3 Up { get; set; }
    }

    public class AudioListener
    {
        public Vector3 Forward { get; set; }
        public Vector3 Position { get; set; }
        public Vector3 Up { get; set; }
    }
}
