using System;
using System.IO;
using CommunicatorIICommon;
using Xunit;

namespace CommunicatorIICommon.Tests
{
    public class ConfigContainerTests
    {
        // The folder defaults check for the install folder "C:/Program Files/Velvono", which on Linux is a path relative to the working folder.
        private static string NewConfigFolder()
        {
            Directory.CreateDirectory("C:/Program Files/Velvono");
            var folder = Path.Combine(Path.GetTempPath(), "comm2config_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigContainer.FileName0), Path.Combine(folder, ConfigContainer.FileName0));
            return folder;
        }

        [Fact]
        public void SavedConfigurationIsLoadedAgain()
        {
            var folder = NewConfigFolder();
            var container = new ConfigContainer(folder);
            Assert.True(File.Exists(container.FullPathFileName));
            Assert.Equal(822, container.RESTPort);
            Assert.Equal(Path.Combine("/tmp/velvono/parserfolder", "parserfolder_InBox"), container.ParserFolder.InBox.Name);

            container.RESTPort = 8822;
            container.ComPort = "/dev/ttyusb1";
            container.ParserMaxTimeout = 5000;
            container.Password = "Farm2Secret";
            container.Save();

            var loaded = new ConfigContainer(folder);
            Assert.Equal(8822, loaded.RESTPort);
            Assert.Equal("/dev/ttyusb1", loaded.ComPort);
            Assert.Equal(5000, loaded.ParserMaxTimeout);
            Assert.Equal(115200, loaded.BaudRate);
            Assert.Equal("Farm2Secret", loaded.Password);
        }

        [Fact]
        public void NewerDefaultReplacesTheConfiguration()
        {
            var folder = NewConfigFolder();
            var container = new ConfigContainer(folder);
            container.RESTPort = 9000;
            container.Save();
            File.SetLastWriteTime(container.FullPathFileName, DateTime.Now.AddDays(-1));

            Assert.Equal(822, new ConfigContainer(folder).RESTPort);
        }
    }
}
