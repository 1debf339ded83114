/*
 * Gives LanguageText rows a connector that forwards command text and arguments to the base data
 * reader, with a ten-minute timeout.
 */
using CommunicatorIICommon;
using System;

namespace CommunicatorII
{
    public class DBLanguageTexts : DbConnector<LanguageText>
    {
        public bool GetDataFromTable(string CommandText, object[] array)
        {
            return ExecuteCommandDataReader(CommandText, array);
        }
        public override TimeSpan TimeOut { get; set; } = new TimeSpan(0, 10, 0);        
    }
}
