using System;
using System.Linq;
using System.Net;
using CommunicatorIICommon;
using DalraZo.Contract.AlarmSystem;
using DalraZo.Contract.AlarmSystem.Enums;
using Newtonsoft.Json;
using Xunit;

namespace CommunicatorII.Tests
{
    [Collection("CommunicatorII")]
    public class RestServiceTests
    {
        private readonly CommunicatorIIFixture _farm;

        public RestServiceTests(CommunicatorIIFixture farm)
        {
            _farm = farm;
            _farm.ClearTables();
        }

        private string Url(string path) => "http://localhost:" + _farm.Container.RESTPort + "/" + path;

        [Fact]
        public void TheWebAppReadsAndWritesTablesAndAsksThroughTheDispatcher()
        {
            _farm.AddOperator("Rita", "505556666", 1);
            ObjectFactory.CreateType<DbActiveAlarmsExtended>().Insert(new ActiveAlarmsTable { ID = 9, HouseId = 0, TypeId = 174, Time = DateTime.Now.ToString() });
            WebFactory.Start();
            try
            {
                using (var client = new WebClient())
                {
                    var alarms = JsonConvert.DeserializeObject<ActiveAlarmsTable[]>(client.DownloadString(Url("GetActiveAlarms")));
                    Assert.Single(alarms, alarm => alarm.TypeId == 174);

                    client.Headers[HttpRequestHeader.ContentType] = "application/json";
                    client.UploadString(Url("SetFarmName"), "POST", "{\"name\":\"North Farm\"}");
                    Assert.Equal("North Farm", JsonConvert.DeserializeObject<string>(client.DownloadString(Url("GetFarmName"))));

                    var response = JsonConvert.DeserializeObject<clsAlarmSystemResponse>(client.DownloadString(
                        Url("GetAlarmSystemNotification?RequestedType=" + (int)eAlarmSystemDataTypes.OperatorsTable + "&strEncryptedParams=")));
                    Assert.True(response.IsSuccess);
                    var operators = clsCryptoHelper.DecryptToDataSet(response.DataStr).Tables[0];
                    Assert.Contains(operators.Rows.Cast<System.Data.DataRow>(), row => (string)row["Name"] == "Rita");
                }
            }
            finally
            {
                WebFactory.Stop();
            }
        }
    }
}
