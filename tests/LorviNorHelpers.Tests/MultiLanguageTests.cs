using System.Collections.Generic;
using System.IO;
using LorviNor.Helpers.MultiLnaguages;
using Xunit;

namespace LorviNorHelpers.Tests
{
    public class MultiLanguageTests
    {
        private static clsHelperMngIng_MultiLanguage load()
        {
            var csv = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".csv");
            File.WriteAllText(csv, "MsgTag\tENGLISH\tSPANISH\r\nAP_Install\tInstall\tInstalar\r\nAP_Cancel\tCancel\tCancelar\r\n");
            return new clsHelperMngIng_MultiLanguage(csv, "ENGLISH");
        }

        [Fact]
        public void TextsAreFoundByLanguageAndTag()
        {
            var multiLanguage = load();
            Assert.Equal("Instalar", multiLanguage.GetValue("SPANISH", "AP_Install"));
            Assert.Equal("Cancel", multiLanguage.GetValue("AP_Missing,AP_Cancel"));
            Assert.Equal(new Dictionary<string, string> { { "AP_Install", "Install" }, { "AP_Cancel", "Cancel" } }, multiLanguage.GetValuesByTags("ENGLISH", "AP_Install,AP_Cancel,AP_Missing"));
        }

        [Fact]
        public void UnknownLanguageTagOrFileGiveNothing()
        {
            var multiLanguage = load();
            Assert.True(string.IsNullOrEmpty(multiLanguage.GetValue("FRENCH", "AP_Install")));
            Assert.True(string.IsNullOrEmpty(multiLanguage.GetValue("ENGLISH", "AP_Missing")));
            Assert.Throws<FileNotFoundException>(() => new clsHelperMngIng_MultiLanguage("/no/such/MultiLanguage.csv", "ENGLISH"));
        }
    }
}
