// Stands in for System.Speech.Synthesis (Windows' text-to-speech engine), which Mono does not have: the members
// 076_RenveDor's alerts call. This machine has no speech engine or audio device, so the one installed voice
// ("Console") "speaks" by writing each text as a line to the standard output.
using System;
using System.Collections.ObjectModel;

namespace System.Speech.Synthesis
{
    public class VoiceInfo
    {
        internal VoiceInfo(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }

    public class InstalledVoice
    {
        internal InstalledVoice(VoiceInfo info)
        {
            VoiceInfo = info;
        }

        public VoiceInfo VoiceInfo { get; private set; }
    }

    public sealed class SpeechSynthesizer : IDisposable
    {
        private static readonly InstalledVoice[] s_voices = { new InstalledVoice(new VoiceInfo("Console")) };

        private VoiceInfo m_voice = s_voices[0].VoiceInfo;

        public ReadOnlyCollection<InstalledVoice> GetInstalledVoices()
        {
            return new ReadOnlyCollection<InstalledVoice>(s_voices);
        }

        /// <summary>Selects an installed voice by name; a name no voice has throws, as the engine does.</summary>
        public void SelectVoice(string name)
        {
            foreach (InstalledVoice voice in s_voices)
            {
                if (voice.VoiceInfo.Name == name)
                {
                    m_voice = voice.VoiceInfo;
                    return;
                }
            }
            throw new ArgumentException("Cannot set voice. No matching voice is installed or the voice was disabled.", "name");
        }

        /// <summary>The default device is the only one here: the standard output.</summary>
        public void SetOutputToDefaultAudioDevice()
        {
        }

        public void Speak(string textToSpeak)
        {
            Console.Out.WriteLine(textToSpeak);
            Console.Out.Flush();
        }

        public void Dispose()
        {
        }
    }
}
