/*
 * Holds the current measurement unit for each of eight quantities, starting from metric defaults.
 * SetUnits either copies all eight from a clsMngIns_UnitConverterSettings or reads them from a
 * settings DataRow, where only columns present in the row's table change their unit. Neither
 * overload here forces weight, capacity and volume to follow the length unit, unlike the settings
 * class.
 */
using System;
using System.Data;
using Velvono.Interfaces.Models;
using DalraZo.Helpers;

namespace DalraZo.Contract
{
    public class clsMng_UnitsConverter
    {
        public eTempUnits TemperatureUnit { get; set; }

        public eWeightUnits WeightUnit { get; set; }

        public ePressureUnits PressureUnit { get; set; }

        public eCapacityUnits CapacityUnit { get; set; }

        public virtual eLengthUnits LengthUnit { get; set; }

        public virtual eVolumeFluidUnits VolumeFluidUnit { get; set; }

        public eSpeedUnits SpeedUnit { get; set; }

        public eRainUnits RainUnit { get; set; }

        public clsMng_UnitsConverter()
        {
            TemperatureUnit = eTempUnits.Celsius;
            WeightUnit = eWeightUnits.Kg;
            PressureUnit = ePressureUnits.PSI;
            CapacityUnit = eCapacityUnits.KwCoolingHeat;
            LengthUnit = eLengthUnits.METERIC;
            VolumeFluidUnit = eVolumeFluidUnits.Litter;
            // Speed starts at M_SEC here, while clsMngIns_UnitConverterSettings starts at KM_H.
            SpeedUnit = eSpeedUnits.M_SEC;
            RainUnit = eRainUnits.MM;
        }

        /// <summary>
        /// The settings object must not be null; a null argument throws NullReferenceException on
        /// the first property read.
        /// </summary>
        public void SetUnits(clsMngIns_UnitConverterSettings prmUnitConverterSettings)
        {
            TemperatureUnit = prmUnitConverterSettings.TemperatureUnit;
            WeightUnit = prmUnitConverterSettings.WeightUnit;
            PressureUnit = prmUnitConverterSettings.PressureUnit;
            CapacityUnit = prmUnitConverterSettings.CapacityUnit;
            LengthUnit = prmUnitConverterSettings.LengthUnit;
            VolumeFluidUnit = prmUnitConverterSettings.VolumeFluidUnit;
            SpeedUnit = prmUnitConverterSettings.SpeedUnit;
            RainUnit = prmUnitConverterSettings.RainUnit;
        }

        public void SetUnits(DataRow prmDrSetting)
        {
            if (prmDrSetting.Table.Columns.Contains("TempUnit"))
            {
                // Each present cell goes through ChkNullStr and then int.Parse, which throws
                // FormatException when the text is not an integer. Any parsed number is cast to
                // the enum as is, so values outside the defined members are kept.
                TemperatureUnit = (eTempUnits)int.Parse(clsHelperMngStat_Convert.ChkNullStr(prmDrSetting["TempUnit"]));
            }

            if (prmDrSetting.Table.Columns.Contains("WeightUnit"))
            {
                WeightUnit = (eWeightUnits)int.Parse(clsHelperMngStat_Convert.ChkNullStr(prmDrSetting["WeightUnit"]));
            }

            if (prmDrSetting.Table.Columns.Contains("PressureUnit"))
            {
                PressureUnit = (ePressureUnits)int.Parse(clsHelperMngStat_Convert.ChkNullStr(prmDrSetting["PressureUnit"]));
            }

            // The capacity unit comes from the column named FanAirCapacity.
            if (prmDrSetting.Table.Columns.Contains("FanAirCapacity"))
            {
                CapacityUnit = (eCapacityUnits)int.Parse(clsHelperMngStat_Convert.ChkNullStr(prmDrSetting["FanAirCapacity"]));
            }

            if (prmDrSetting.Table.Columns.Contains("LengthUnit"))
            {
                LengthUnit = (eLengthUnits)int.Parse(clsHelperMngStat_Convert.ChkNullStr(prmDrSetting["LengthUnit"]));
            }

            if (prmDrSetting.Table.Columns.Contains("VolumeUnit"))
            {
                VolumeFluidUnit = (eVolumeFluidUnits)int.Parse(clsHelperMngStat_Convert.ChkNullStr(prmDrSetting["VolumeUnit"]));
            }

            // Speed is read from the column named WindSpeedUnity.
            if (prmDrSetting.Table.Columns.Contains("WindSpeedUnity"))
            {
                SpeedUnit = (eSpeedUnits)int.Parse(clsHelperMngStat_Convert.ChkNullStr(prmDrSetting["WindSpeedUnity"]));
            }

            // Rain is reset to MM on every call, whatever the row holds.
            RainUnit = eRainUnits.MM;
        }
    }
}
