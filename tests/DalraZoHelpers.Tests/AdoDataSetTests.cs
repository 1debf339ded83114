using System.Collections.Generic;
using System.Data;
using DalraZo.Helpers.Data;
using Xunit;

namespace DalraZoHelpers.Tests
{
    [Collection("PostgreSQL")]
    public class AdoDataSetTests
    {
        private readonly string _connStr;

        public AdoDataSetTests(PostgreSqlFixture prmFixture)
        {
            _connStr = prmFixture.ConnectionString;
        }

        [Fact]
        public void StoredProcedureRunsOnTheDatabaseTheConnectionStringNames()
        {
            using (var adoContext = new clsHelperMngIns_AdoDataSet(_connStr))
            {
                var lstParams = new Dictionary<string, object>()
                {
                    {"@SessionID", "s-1"},
                    {"@GatewayCode", "GW7"},
                    {"@ActionTypeID", 3},
                    {"@Version", "1.50.8_3"},
                    {"@InstalledVersion", null},
                    {"@ConnectedFromCountry", "IL"},
                };
                adoContext.ExecuteSp("[VelvonoWeb].[AddLorviNorLogRecord]", lstParams);

                var dt = adoContext.FillDataTable("select * from [VelvonoWeb].[tb_LorviNorLog] where \"SessionID\" = 's-1'");
                Assert.Single(dt.Rows);
                Assert.Equal("GW7", dt.Rows[0]["GatewayCode"]);
                Assert.Equal(3, dt.Rows[0]["ActionTypeID"]);
                Assert.Equal(System.DBNull.Value, dt.Rows[0]["InstalledVersion"]);
            }
        }

        [Fact]
        public void RowsWrittenBackByUpdateDataTableAreFoundByAProcedure()
        {
            using (var adoContext = new clsHelperMngIns_AdoDataSet(_connStr))
            {
                var lstParams = new Dictionary<string, object> { { "prmSerialNumber", "SN-42" } };
                Assert.Equal(0, adoContext.ExecuteSpDataTable("VelvonoWeb.CheckIfGatewayIsRegistered", lstParams).Rows.Count);

                var dt = adoContext.GetSelectCommand("SELECT * FROM VelvonoWeb.tb_RegisteredGateways WHERE 1=0");
                dt.TableName = "VelvonoWeb.tb_RegisteredGateways";
                var row = dt.NewRow();
                row["GatewayCode"] = "GW42";
                row["SerialNumber"] = "SN-42";
                dt.Rows.Add(row);
                adoContext.UpdateDataTable(dt);

                var dtResult = adoContext.ExecuteSpDataTable("VelvonoWeb.CheckIfGatewayIsRegistered", lstParams);
                Assert.Equal("GW42", Assert.Single(dtResult.AsEnumerable())["GatewayCode"]);

                adoContext.TruncateTable("VelvonoWeb.tb_RegisteredGateways");
                Assert.Equal(0, adoContext.ExecuteSpDataTable("VelvonoWeb.CheckIfGatewayIsRegistered", lstParams).Rows.Count);
            }
        }

        [Fact]
        public void CheckConnTellsAReachableDatabaseFromAnUnreachableOne()
        {
            Assert.True(clsHelperMngStat_AdoDataSet.CheckConn(_connStr));
            Assert.False(clsHelperMngStat_AdoDataSet.CheckConn(_connStr.Replace("Password=", "Password=wrong")));
        }
    }
}
