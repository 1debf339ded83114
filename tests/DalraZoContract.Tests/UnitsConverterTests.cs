using System.Data;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using Velvono.Interfaces.Models;
using Xunit;

namespace DalraZoContract.Tests
{
    public class UnitsConverterTests
    {
        private static clsMngIns_UnitConverterSettings units(eTempUnits prmTemp, eLengthUnits prmLength, ePressureUnits prmPressure)
        {
            var settings = new clsMngIns_UnitConverterSettings();
            settings.TemperatureUnit = prmTemp;
            settings.LengthUnit = prmLength;
            settings.PressureUnit = prmPressure;
            return settings;
        }

        [Fact]
        public void ValuesConvertToTheUserAndBackToTheController()
        {
            var controller = units(eTempUnits.Celsius, eLengthUnits.METERIC, ePressureUnits.INWC);
            var user = units(eTempUnits.Fahrenheit, eLengthUnits.NON_METRIC, ePressureUnits.INWC);

            Assert.Equal(77.0, clsMngStat_UnitsConverter.ConvertUnitValue(25.0, eUnitType.Temperature, eDataDirection.ToUser, user, controller), 6);
            Assert.Equal(25.0, clsMngStat_UnitsConverter.ConvertUnitValue(77.0, eUnitType.Temperature, eDataDirection.ToController, user, controller), 6);
            Assert.Equal(9.0, clsMngStat_UnitsConverter.ConvertUnitValue(5.0, eUnitType.Temperature_Diff, eDataDirection.ToUser, user, controller), 6);
            Assert.Equal(32.81, clsMngStat_UnitsConverter.ConvertUnitValue(10.0, eUnitType.Length, eDataDirection.ToUser, user, controller), 6);
            Assert.Equal(10.0, clsMngStat_UnitsConverter.ConvertUnitValue(25.4, eUnitType.Length_CM, eDataDirection.ToUser, user, controller), 6);
            Assert.Equal(25.4, clsMngStat_UnitsConverter.ConvertUnitValue(10.0, eUnitType.Length_CM, eDataDirection.ToController, user, controller), 6);
            Assert.Equal("77.0", clsMngStat_UnitsConverter.ConvertUnitValue("25", eUnitType.Temperature, eDataDirection.ToUser, user, controller, "0.0"));
        }

        [Fact]
        public void IgnoredAndNonNumericValuesStayAsTheyAre()
        {
            var controller = units(eTempUnits.Celsius, eLengthUnits.METERIC, ePressureUnits.INWC);
            var user = units(eTempUnits.Fahrenheit, eLengthUnits.NON_METRIC, ePressureUnits.INWC);
            Assert.Equal(clsMngStat_UnitsConverter.C_IgnoredValue,
                clsMngStat_UnitsConverter.ConvertUnitValue(clsMngStat_UnitsConverter.C_IgnoredValue, eUnitType.Temperature, eDataDirection.ToUser, user, controller));
            Assert.Equal("n/a", clsMngStat_UnitsConverter.ConvertUnitValue("n/a", eUnitType.Temperature, eDataDirection.ToUser, user, controller));
            Assert.Equal(25.0, clsMngStat_UnitsConverter.ConvertUnitValue(25.0, eUnitType.None, eDataDirection.ToUser, user, controller));
        }

        [Fact]
        public void UnitsAreSetFromTheSettingsRow()
        {
            var dt = new DataTable();
            dt.Columns.Add("TempUnit");
            dt.Columns.Add("LengthUnit");
            dt.Rows.Add("1", "1");
            var converter = new clsMng_UnitsConverter();
            converter.SetUnits(dt.Rows[0]);
            Assert.Equal(eTempUnits.Fahrenheit, converter.TemperatureUnit);
            Assert.Equal(eLengthUnits.NON_METRIC, converter.LengthUnit);
            Assert.Equal(eWeightUnits.Kg, converter.WeightUnit);
        }
    }
}
