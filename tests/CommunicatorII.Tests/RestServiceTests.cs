using System;
using System.Data;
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

        /// <summary>The REST service as the service starts it.</summary>
        private static void Rest(Action<WebClient> calls)
        {
            WebFactory.Start();
            try
            {
                using (var client = new WebClient())
                    calls(client);
            }
            finally
            {
                WebFactory.Stop();
            }
        }

        private void Post(WebClient client, string operation, string json)
        {
            client.Headers[HttpRequestHeader.ContentType] = "application/json";
            client.UploadString(Url(operation), "POST", json);
        }

        /// <summary>A table as the gateway sends it, encrypted; a note column grows until the Base64 holds '=', '+' and '/'.</summary>
        private static string Encrypted(DataTable table)
        {
            table.Columns.Add("Note");
            var dataSet = new DataSet();
            dataSet.Tables.Add(table);
            string data;
            while (!((data = clsCryptoHelper.EncryptFromDataSet(dataSet)).Contains("=") && data.Contains("+") && data.Contains("/")))
                table.Rows[0]["Note"] += "x";
            return data;
        }

        [Fact]
        public void TheWebAppReadsAndWritesTablesAndAsksThroughTheDispatcher()
        {
            _farm.AddOperator("Rita", "505556666", 1);
            ObjectFactory.CreateType<DbActiveAlarmsExtended>().Insert(new ActiveAlarmsTable { ID = 9, HouseId = 0, TypeId = 174, Time = DateTime.Now.ToString() });
            Rest(client =>
            {
                var alarms = JsonConvert.DeserializeObject<ActiveAlarmsTable[]>(client.DownloadString(Url("GetActiveAlarms")));
                Assert.Single(alarms, alarm => alarm.TypeId == 174);

                Post(client, "SetFarmName", "{\"name\":\"North Farm\"}");
                Assert.Equal("North Farm", JsonConvert.DeserializeObject<string>(client.DownloadString(Url("GetFarmName"))));

                var response = JsonConvert.DeserializeObject<clsAlarmSystemResponse>(client.DownloadString(
                    Url("GetAlarmSystemNotification?RequestedType=" + (int)eAlarmSystemDataTypes.OperatorsTable + "&strEncryptedParams=")));
                Assert.True(response.IsSuccess);
                var operators = clsCryptoHelper.DecryptToDataSet(response.DataStr).Tables[0];
                Assert.Contains(operators.Rows.Cast<DataRow>(), row => (string)row["Name"] == "Rita");
            });
        }

        [Fact]
        public void TheGatewaysWriteArrivesWhole()
        {
            var farm = new DataTable("Farm");
            farm.Columns.Add("Key");
            farm.Columns.Add("value");
            farm.Rows.Add("FarmName", "Hill Farm");
            Rest(client =>
            {
                // as DalraZoGatewayBL's clsMngStat_Communicator.SetAlarmSystemNotification builds it
                var response = JsonConvert.DeserializeObject<clsAlarmSystemResponse>(client.DownloadString(Url(
                    "SetAlarmSystemNotification?RequestedType=" + (int)eAlarmSystemDataTypes.FarmName + "&MyDataSet=" + Uri.EscapeDataString(Encrypted(farm)))));
                Assert.True(response.IsSuccess);
                Assert.Equal("Hill Farm", JsonConvert.DeserializeObject<string>(client.DownloadString(Url("GetFarmName"))));
            });
        }

        [Fact]
        public void AnUnknownRequestedTypeIsAnsweredWithAnErrorAndTheServiceGoesOn()
        {
            Rest(client =>
            {
                var error = Assert.Throws<WebException>(() => client.DownloadString(Url("SetAlarmSystemNotification?RequestedType=NoSuchType&MyDataSet=x")));
                Assert.Equal(HttpStatusCode.BadRequest, ((HttpWebResponse)error.Response).StatusCode);
                Post(client, "SetFarmName", "{\"name\":\"After Farm\"}");
                Assert.Equal("After Farm", JsonConvert.DeserializeObject<string>(client.DownloadString(Url("GetFarmName"))));
            });
        }

        [Fact]
        public void ATwoParameterPostRuns()
        {
            var operators = new DataTable("Operators");
            foreach (var column in new[] { "Name", "PhoneNumber", "SMSNumber" })
                operators.Columns.Add(column);
            operators.Rows.Add("Noa", "0521112222", "521112222");
            Rest(client => Post(client, "SetOperatorsTable", JsonConvert.SerializeObject(new { Operators = Encrypted(operators), response = new clsAlarmSystemResponse() })));
            Assert.Contains(ObjectFactory.CreateType<DbOperators>(), one => one.Name == "Noa" && one.SMSNumber == "521112222");
        }

        [Fact]
        public void DeleteOperatorRemovesAnOperatorWithColumnsLeftUnset()
        {
            Rest(client =>
            {
                Post(client, "AddOperator", JsonConvert.SerializeObject(new
                {
                    oper = new { Name = "Avi", PhoneNumber = "0501234567", SMSNumber = "501234567", Email = "avi@farm.example", FromTime = "00:00", ToTime = "23:59" }
                }));
                int id = ObjectFactory.CreateType<DbOperators>().Single(one => one.Name == "Avi").ID;
                Post(client, "DeleteOperator", "{\"id\":" + id + "}");
            });
            Assert.DoesNotContain(ObjectFactory.CreateType<DbOperators>(), one => one.Name == "Avi");
        }
    }
}
