using System.IO;
using DalraZo.Helpers.Settings;
using Xunit;

namespace DalraZoHelpers.Tests
{
    public class SettingsFileTests
    {
        [Fact]
        public void KeyValueLinesAreReadAndOtherLinesSkipped()
        {
            var file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".txt");
            File.WriteAllText(file, "ComPort==COM3\r\nno delimiter here\r\nUrl==http://127.0.0.1/a==b\r\n Baudrate==9600 \r\n");

            var settings = clsMngStat_SettingFileToDictionary.CreateDictionaryFromSettingFile(file);

            Assert.Equal(2, settings.Count);
            Assert.Equal("COM3", settings["ComPort"]);
            Assert.Equal("9600", settings["Baudrate"]);
            Assert.Empty(clsMngStat_SettingFileToDictionary.CreateDictionaryFromSettingFile(file + ".missing"));
        }

        [Fact]
        public void AFileWithLineFeedEndingsIsRead()
        {
            var file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".txt");
            File.WriteAllText(file, "ComPort==COM3\nBaudrate==9600\n");

            var settings = clsMngStat_SettingFileToDictionary.CreateDictionaryFromSettingFile(file);

            Assert.Equal("COM3", settings["ComPort"]);
            Assert.Equal("9600", settings["Baudrate"]);
        }
    }
}
