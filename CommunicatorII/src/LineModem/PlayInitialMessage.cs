using System;
using System.Speech.Synthesis;
using CommunicatorIICommon;

namespace CommunicatorII.LineModem
{
    /// <summary>
    /// The called operator has answered: the line says which farm is calling, then the alarms are read to him (PlayVoice).
    /// (A caller who rings the farm is not known: he is asked for his PIN first, PasswordConfirm.)
    /// </summary>
    public class PlayInitialMessage : LineModemState
    {
        public override bool DoAction(LineModemContext _lineModemContextState)
        {
            ErrorHandler.DebugMessage("LineModem Inside DoAction of PlayInitialMessage");
            try
            {
                using (var reader = new SpeechSynthesizer())
                {
                    reader.SelectVoiceByHints(VoiceGender.Female);
                    reader.Speak("Alarm message from farm " + ObjectFactory.CreateType<DBFarmName>().FarmName + ".");
                }
            }
            catch (Exception e)
            {
                ErrorHandler.ProcessException(e);
            }
            var playVoice = new PlayVoice();
            _lineModemContextState.SetNewState(playVoice);
            return playVoice.DoAction(_lineModemContextState);
        }
    }
}
