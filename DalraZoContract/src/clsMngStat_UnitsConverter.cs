/*
 * Converts measured values between the units a controller uses and the units a user has chosen, in
 * either direction, and can render the result as text. The string overload parses the text, calls
 * the double overload and formats the result. The double overload uses eUnitType to pick a formula
 * and eDataDirection to pick which settings object supplies the source unit and which the target.
 * IsConversionRequired reports, per unit type, whether the two settings differ in a way that needs
 * conversion. C_IgnoredValue passes through the double overload unchanged, and some pressure
 * conversions return it, so callers can detect it.
 */
using Velvono.Interfaces.Models;
using DalraZo.Contract.Enums;
using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace DalraZo.Contract
{
    public static class clsMngStat_UnitsConverter
    {
        #region Public Parameters

        /// <summary>
        /// Sentinel value. The double ConvertUnitValue returns it unchanged without converting it,
        /// ConvertPressure returns it when PSI is paired with PASCAL, and the string overload
        /// prints it with plain ToString instead of the requested format.
        /// </summary>
        public static double C_IgnoredValue = -9999;

        public static double C_NotApplicableValue = -8888;

        private static Regex digitsRegex = new Regex(@"\d+");
        #endregion

        /// <summary>
        /// Turns text into converted text. If double.TryParse, using the current culture, fails on
        /// input such as "" or "abc", the original string is returned untouched and no conversion
        /// runs. Otherwise the number goes through the double overload with the same unit type,
        /// direction and settings, and is then formatted.
        /// </summary>
        public static string ConvertUnitValue(String prmValue, eUnitType prmUnitType, eDataDirection prmDirection, clsMngIns_UnitConverterSettings prmUserUnitSettings, clsMngIns_UnitConverterSettings prmControllerUnitSettings, string prmFormat = null)
        {
            var result = prmValue;
            double value;
            if (double.TryParse(prmValue, out value))
            {
                value = ConvertUnitValue(value, prmUnitType, prmDirection, prmUserUnitSettings, prmControllerUnitSettings);
                // For pressure shown to a user in Pascal, the fraction is dropped and the format
                // is forced to N0, whatever prmFormat was passed. For example, 101.7 becomes 101
                // and prints as "101", and 1234.9 prints as "1,234" under a culture that groups
                // with commas.
                if ((prmUnitType == eUnitType.Pressure || prmUnitType == eUnitType.PressureAC2000)
                    && prmDirection == eDataDirection.ToUser 
                    && prmUserUnitSettings.PressureUnit == ePressureUnits.PASCAL)
                {
                    value = Math.Floor(value);
                    prmFormat = "N0";
                }
                // The sentinel and a blank or null format both fall back to value.ToString(). The
                // sentinel does so even when a format was given, so it always prints as -9999
                // rather than in a formatted form.
                if (value == C_IgnoredValue || string.IsNullOrWhiteSpace(prmFormat))
                {
                    result = value.ToString();
                }
                else
                {
                    result = FormatWithoutRounding(value, prmFormat);
                }

            }
            return result;
        }

        /// <summary>
        /// Applies prmFormat to the value as a composite format, or returns ToString when the
        /// format is blank. Both paths use the current culture.
        /// </summary>
        public static string FormatWithoutRounding(double prmValue, string prmFormat)
        {
            string result = prmValue.ToString();
            if (!string.IsNullOrWhiteSpace(prmFormat))
            {
                // The inner string.Format turns "N2" into "{0:N2}", where the doubled braces are
                // escapes that yield single braces. The outer call then formats prmValue with that
                // pattern.
                result = string.Format(string.Format("{{0:{0}}}", prmFormat), prmValue);
            }
            return result;
        }

        /// <summary>
        /// Constants :
        /// Length_WOC-  stands for length without offset correction
        /// Weight_WOC-  stands for weight without offset correction
        /// </summary>
        /// <param name="prmValue">Initial units</param>
        /// <param name="prmUnitType">Unit type</param>
        /// <param name="prmDirection">Data Direction: to user or from user</param>
        /// <param name="prmUserUnitSettings">User unit settings</param>
        /// <param name="prmControllerUnitSettings">Controller Unit Seetings</param>
        /// <returns></returns>
        public static double ConvertUnitValue(double prmValue, eUnitType prmUnitType, eDataDirection prmDirection, clsMngIns_UnitConverterSettings prmUserUnitSettings, clsMngIns_UnitConverterSettings prmControllerUnitSettings)
        {
            // Starting from the input means None, Percent, Volume_Fluid and any unit type with no
            // case below all return the value as given, and so does C_IgnoredValue, which skips
            // the switch entirely.
            double result = prmValue;

            if (prmValue != C_IgnoredValue)
            {
                // In every case except PressureAC2000, ToUser converts from the controller's unit
                // to the user's unit, and any other direction converts from the user's unit to the
                // controller's. Each case reads from both settings objects only the unit setting
                // for its own quantity.
                switch (prmUnitType)
                {
                    case eUnitType.None:
                        break;

                    case eUnitType.Temperature:
                        if (prmDirection == eDataDirection.ToUser)
                        {
                            result = ConvertTemperature(prmValue, prmControllerUnitSettings.TemperatureUnit, prmUserUnitSettings.TemperatureUnit);
                        }
                        else
                        {
                            result = ConvertTemperature(prmValue, prmUserUnitSettings.TemperatureUnit, prmControllerUnitSettings.TemperatureUnit);
                        }
                        break;

                    case eUnitType.Temperature_Diff:
                        if (prmDirection == eDataDirection.ToUser)
                        {
                            result = ConvertTemperatureDiff(prmValue, prmControllerUnitSettings.TemperatureUnit, prmUserUnitSettings.TemperatureUnit);
                        }
                        else
                        {
                            result = ConvertTemperatureDiff(prmValue, prmUserUnitSettings.TemperatureUnit, prmControllerUnitSettings.TemperatureUnit);
                        }
                        break;

                    // Length_WOC converts exactly like Length here, and Weight_WOC like Weight
                    // further down. The _WOC types differ only in IsConversionRequired when
                    // isMinMax is true.
                    case eUnitType.Length:
                    case eUnitType.Length_WOC:
                        if (prmDirection == eDataDirection.ToUser)
                        {
                            result = ConvertLength(prmValue, prmControllerUnitSettings.LengthUnit, prmUserUnitSettings.LengthUnit);
                        }
                        else
                        {
                            result = ConvertLength(prmValue, prmUserUnitSettings.LengthUnit, prmControllerUnitSettings.LengthUnit);
                        }
                        break;

                    // Length_CM is driven by the same LengthUnit setting as Length but uses
                    // ConvertLength_Cm_Inch, whose factor is 2.54 instead of 3.281.
                    case eUnitType.Length_CM:
                        if (prmDirection == eDataDirection.ToUser)
                        {
                            result = ConvertLength_Cm_Inch(prmValue, prmControllerUnitSettings.LengthUnit, prmUserUnitSettings.LengthUnit);
                        }
                        else
                        {
                            result = ConvertLength_Cm_Inch(prmValue, prmUserUnitSettings.LengthUnit, prmControllerUnitSettings.LengthUnit);
                        }
                        break;

                    case eUnitType.Percent:
                        result = prmValue;
                        break;

                    case eUnitType.Weight:
                    case eUnitType.Weight_WOC:
                        if (prmDirection == eDataDirection.ToUser)
                        {
                            result = ConvertWeight(prmValue, prmControllerUnitSettings.WeightUnit, prmUserUnitSettings.WeightUnit);
                        }
                        else
                        {
                            result = ConvertWeight(prmValue, prmUserUnitSettings.WeightUnit, prmControllerUnitSettings.WeightUnit);
                        }
                        break;

                    // Air volume is converted with the CapacityUnit setting, so it follows the
                    // same PPM and KG1000SquareMeters pair as the capacity part of CapacityWeight.
                    case eUnitType.Volume_Air:
                        if (prmDirection == eDataDirection.ToUser)
                        {
                            result = ConvertCapacity(prmValue, prmControllerUnitSettings.CapacityUnit, prmUserUnitSettings.CapacityUnit);
                        }
                        else
                        {
                            result = ConvertCapacity(prmValue, prmUserUnitSettings.CapacityUnit, prmControllerUnitSettings.CapacityUnit);
                        }
                        break;

                    case eUnitType.Volume_Fluid:
                        result = prmValue;
                        break;

                    case eUnitType.Wind_Speed:
                        if (prmDirection == eDataDirection.ToUser)
                        {
                            result = ConvertWindSpeed(prmValue, prmControllerUnitSettings.SpeedUnit, prmUserUnitSettings.SpeedUnit);
                        }
                        else
                        {
                            result = ConvertWindSpeed(prmValue, prmUserUnitSettings.SpeedUnit, prmControllerUnitSettings.SpeedUnit);
                        }
                        break;

                    case eUnitType.Pressure:
                        if (prmDirection == eDataDirection.ToUser)
                        {
                            result = ConvertPressure(prmValue, prmControllerUnitSettings.PressureUnit, prmUserUnitSettings.PressureUnit);
                        }
                        else
                        {
                            result = ConvertPressure(prmValue, prmUserUnitSettings.PressureUnit, prmControllerUnitSettings.PressureUnit);
                        }
                        break;

                    // Here the direction is handed to ConvertPressureAC2000 itself, which always
                    // receives the controller unit first and the user unit second. The factor it
                    // applies therefore depends on the user's unit in both directions.
                    case eUnitType.PressureAC2000:
                        result = ConvertPressureAC2000(prmValue, prmControllerUnitSettings.PressureUnit, prmUserUnitSettings.PressureUnit, prmDirection);
                        break;

                    // In each branch the weight step uses the two settings in the opposite order
                    // to the capacity step. For example, ToUser with controller Kg and user Lb
                    // divides the intermediate value by 2.2026 instead of multiplying by it.
                    case eUnitType.CapacityWeight:
                        // CO2 Values invert the order of conversion 
                        if (prmDirection == eDataDirection.ToUser) // device ---> touch
                        {
                            // 1st conversion capacity from ppm to kg/1000sqmeters (temp units include accumalation without adding to the name)
                            result = ConvertCapacity(prmValue, prmControllerUnitSettings.CapacityUnit, prmUserUnitSettings.CapacityUnit);

                            // 2nd conversion Weight from kg/square meter to Lb/feetsquare
                            result = ConvertWeight(result, prmUserUnitSettings.WeightUnit, prmControllerUnitSettings.WeightUnit);
                        }
                        else // touch ---> device
                        {
                            // 1st conversion Weight from kg/square meter to Lb/feetsquare
                            result = ConvertWeight(prmValue, prmControllerUnitSettings.WeightUnit, prmUserUnitSettings.WeightUnit);

                            // 2nd conversion capacity from ppm to kg/1000sqmeters (temp units include accumalation without adding to the name)
                            result = ConvertCapacity(result, prmUserUnitSettings.CapacityUnit,  prmControllerUnitSettings.CapacityUnit);
                            
                        }
                        break;
                    // Water pressure is selected by the LengthUnit setting, not PressureUnit, so
                    // it converts whenever the two length settings differ.
                    case eUnitType.WaterPressure:
                        if (prmDirection == eDataDirection.ToUser)
                        {
                            result = ConvertWaterPressure(prmValue, prmControllerUnitSettings.LengthUnit, prmUserUnitSettings.LengthUnit);
                        }
                        else
                        {
                            result = ConvertWaterPressure(prmValue, prmUserUnitSettings.LengthUnit, prmControllerUnitSettings.LengthUnit);
                        }
                        break;
                }
            }
            return result;
        }

        /// <summary>
        /// Reports whether a value of this unit type would be changed under these settings. Unit
        /// types with no case, such as None and PressureAC2000, report false. With isMinMax true,
        /// Length_WOC and Weight_WOC report false, while Length and Weight still compare their
        /// units.
        /// </summary>
        public static bool IsConversionRequired(eUnitType prmUnitType, clsMngIns_UnitConverterSettings prmUserUnitSettings, clsMngIns_UnitConverterSettings prmControllerUnitSettings, bool isMinMax = false)
        {
            bool result = false;

            switch (prmUnitType)
            {
                case eUnitType.Temperature:
                case eUnitType.Temperature_Diff:
                    result = (prmControllerUnitSettings.TemperatureUnit != prmUserUnitSettings.TemperatureUnit);
                    break;

                case eUnitType.Length:
                    result = (prmControllerUnitSettings.LengthUnit != prmUserUnitSettings.LengthUnit);
                    break;

                case eUnitType.Length_CM:
                    result = (prmControllerUnitSettings.LengthUnit != prmUserUnitSettings.LengthUnit);
                    break;

                case eUnitType.Length_WOC:
                    if (isMinMax)
                        result = false;
                    else
                        result = (prmControllerUnitSettings.LengthUnit != prmUserUnitSettings.LengthUnit);
                    break;

                case eUnitType.Percent:
                    result = false;
                    break;

                case eUnitType.Weight:
                    result = (prmControllerUnitSettings.WeightUnit != prmUserUnitSettings.WeightUnit);
                    break;

                case eUnitType.Weight_WOC:
                    if (isMinMax)
                        result = false;
                    else
                        result = (prmControllerUnitSettings.WeightUnit != prmUserUnitSettings.WeightUnit);
                    break;

                case eUnitType.Volume_Air:
                    result = (prmControllerUnitSettings.CapacityUnit != prmUserUnitSettings.CapacityUnit);
                    break;

                case eUnitType.Volume_Fluid:
                    result = false;
                    break;

                case eUnitType.Wind_Speed:
                    result = (prmControllerUnitSettings.SpeedUnit != prmUserUnitSettings.SpeedUnit);
                    break;

                case eUnitType.Pressure:
                    // A PSI unit on either side forces true, even when both sides are PSI. Of
                    // those combinations, ConvertPressure returns C_IgnoredValue only when PSI is
                    // paired with PASCAL. Both sides PSI, or PSI with another non-Pascal unit,
                    // come back unchanged.
                    if (prmControllerUnitSettings.PressureUnit == ePressureUnits.PSI || prmUserUnitSettings.PressureUnit == ePressureUnits.PSI)
                    {
                        result = true;
                    }
                    else
                    {
                        result = (prmControllerUnitSettings.PressureUnit != prmUserUnitSettings.PressureUnit);
                    }
                    break;

                // True only when both the capacity unit and the weight unit differ. A mismatch in
                // just one of them gives false.
                case eUnitType.CapacityWeight:
                    result = (prmControllerUnitSettings.CapacityUnit != prmUserUnitSettings.CapacityUnit);
                    result = result && (prmControllerUnitSettings.WeightUnit != prmUserUnitSettings.WeightUnit);
                    break;
                // Always true, whatever the settings; ConvertWaterPressure itself returns the
                // value untouched when the two length units are equal.
                case eUnitType.WaterPressure:
                    result = true;
                 
                   break;
            }


            return result;
        }

        #region Conversion Formulas

        /// <summary>
        /// Temperature Conversion Formulas
        /// </summary>
        /// <param name="prmValue"></param>
        /// <param name="prmSourceUnitType"></param>
        /// <param name="prmTargetUnitType"></param>
        /// <returns></returns>
        public static double ConvertTemperature(double prmValue, eTempUnits prmSourceUnitType, eTempUnits prmTargetUnitType)
        {
            // The result scales with the enum's numeric value. If Fahrenheit is stored as 1,
            // Celsius to Fahrenheit is 1.8·v + 32, so 20 becomes 68, and the reverse is (v − 32) /
            // 1.8, so 68 becomes 20. Equal units, or any other pair, return the input.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                if (prmSourceUnitType == eTempUnits.Celsius && prmTargetUnitType == eTempUnits.Fahrenheit)
                {
                    result = (1.0 + 0.8 * ((short)prmTargetUnitType)) * prmValue + 32 * ((short)prmTargetUnitType);
                }
                else if (prmSourceUnitType == eTempUnits.Fahrenheit && prmTargetUnitType == eTempUnits.Celsius)
                {
                    result = ((prmValue - 32 * ((int)prmSourceUnitType)) / (1.0 + 0.8 * ((int)prmSourceUnitType)));
                }
            }

            return result;
        }

        public static double ConvertTemperatureDiff(double prmValue, eTempUnits prmSourceUnitType, eTempUnits prmTargetUnitType)
        {
            // A temperature difference scales by the same enum-based factor but with no 32 offset,
            // because a difference does not shift with the scale's zero point. If Fahrenheit is
            // stored as 1, a 5 degree Celsius difference becomes 9 and 9 becomes 5.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                if (prmSourceUnitType == eTempUnits.Celsius && prmTargetUnitType == eTempUnits.Fahrenheit)
                {
                    result = prmValue * (1.0 + 0.8 * ((short)prmTargetUnitType));
                }
                else if (prmSourceUnitType == eTempUnits.Fahrenheit && prmTargetUnitType == eTempUnits.Celsius)
                {
                    result = prmValue / (1.0 + 0.8 * ((short)prmSourceUnitType));
                }
            }

            return result;
        }

        /// <summary>
        /// Length Conversion Formulas
        /// </summary>
        /// <param name="prmValue"></param>
        /// <param name="prmSourceUnitType"></param>
        /// <param name="prmTargetUnitType"></param>
        /// <returns></returns>
        public static double ConvertLength(double prmValue, eLengthUnits prmSourceUnitType, eLengthUnits prmTargetUnitType)
        {
            // Only the METERIC to NON_METRIC pair converts, using a factor of 3.281: 10 becomes
            // 32.81 one way and 32.81 becomes 10 the other. Equal units, or any other pair, return
            // the input.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                if (prmSourceUnitType == eLengthUnits.METERIC && prmTargetUnitType == eLengthUnits.NON_METRIC)
                {
                    result = prmValue * (3.281);
                }
                else if (prmSourceUnitType == eLengthUnits.NON_METRIC && prmTargetUnitType == eLengthUnits.METERIC)
                {
                    result = prmValue / (3.281);
                }
            }

            return result;
        }


        /// <summary>
        /// Length Conversion Formulas
        /// </summary>
        /// <param name="prmValue"></param>
        /// <param name="prmSourceUnitType"></param>
        /// <param name="prmTargetUnitType"></param>
        /// <returns></returns>
        public static double ConvertLength_Cm_Inch(double prmValue, eLengthUnits prmSourceUnitType, eLengthUnits prmTargetUnitType)
        {
            // Uses the same METERIC and NON_METRIC switch as ConvertLength, but with factor 2.54
            // and the operations reversed. Metric to non-metric divides, so 254 becomes 100, and
            // non-metric to metric multiplies, so 100 becomes 254.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                if (prmSourceUnitType == eLengthUnits.METERIC && prmTargetUnitType == eLengthUnits.NON_METRIC)
                {
                    result = prmValue / (2.54);
                }
                else if (prmSourceUnitType == eLengthUnits.NON_METRIC && prmTargetUnitType == eLengthUnits.METERIC)
                {
                    result = prmValue * (2.54);
                }
            }

            return result;
        }


        /// <summary>
        /// Weight Conversion Formulas
        /// </summary>
        /// <param name="prmValue"></param>
        /// <param name="prmSourceUnitType"></param>
        /// <param name="prmTargetUnitType"></param>
        /// <returns></returns>
        public static double ConvertWeight(double prmValue, eWeightUnits prmSourceUnitType, eWeightUnits prmTargetUnitType)
        {
            // Kg to Lb multiplies by 2.2026, so 10 becomes 22.026, and Lb to Kg divides by the
            // same factor. Equal units, or any other pair, return the input.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                if (prmSourceUnitType == eWeightUnits.Kg && prmTargetUnitType == eWeightUnits.Lb)
                {
                    result = prmValue * (2.2026);
                }
                else if (prmSourceUnitType == eWeightUnits.Lb && prmTargetUnitType == eWeightUnits.Kg)
                {
                    result = prmValue / (2.2026);
                }
            }
            return result;
        }

        /// <summary>
        /// CO2 capacity Conversion Formulas. Converts ppm->kg*/1000sqmeter.
        /// </summary>
        /// <param name="prmValue"></param>
        /// <param name="prmSourceUnitType"></param>
        /// <param name="prmTargetUnitType"></param>
        /// <returns></returns>
        public static double ConvertCapacity(double prmValue, eCapacityUnits prmSourceUnitType, eCapacityUnits prmTargetUnitType)
        {
            // PPM to KG1000SquareMeters multiplies by 0.588581, so 1000 becomes 588.581, and the
            // reverse divides by it. Equal units, or any other pair, pass the value through.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                if (prmSourceUnitType == eCapacityUnits.PPM && prmTargetUnitType == eCapacityUnits.KG1000SquareMeters)
                {
                    result = prmValue * (0.588581);
                }
                else if (prmSourceUnitType == eCapacityUnits.KG1000SquareMeters && prmTargetUnitType == eCapacityUnits.PPM)
                {
                    result = prmValue / (0.588581);
                }
            }
            return result;
        }

        /// <summary>
        /// Volume Fluid Conversion Formulas
        /// </summary>
        /// <param name="prmValue"></param>
        /// <param name="prmSourceUnitType"></param>
        /// <param name="prmTargetUnitType"></param>
        /// <returns></returns>
        public static double ConvertVolumeFluid(double prmValue, eVolumeFluidUnits prmSourceUnitType, eVolumeFluidUnits prmTargetUnitType)
        {
            // Litter to Gallon multiplies by 0.264, so 10 becomes 2.64, and Gallon to Litter
            // divides, so 2.64 becomes 10. Any other pair returns the input.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                if (prmSourceUnitType == eVolumeFluidUnits.Litter && prmTargetUnitType == eVolumeFluidUnits.Gallon)
                {
                    result = prmValue * (0.264);
                }
                else if (prmSourceUnitType == eVolumeFluidUnits.Gallon && prmTargetUnitType == eVolumeFluidUnits.Litter)
                {
                    result = prmValue / (0.264);
                }
            }

            return result;
        }


        /// <summary>
        /// WindSpeed Conversion Formulas
        /// </summary>
        /// <param name="prmValue"></param>
        /// <param name="prmSourceUnitType"></param>
        /// <param name="prmTargetUnitType"></param>
        /// <returns></returns>
        public static double ConvertWindSpeed(double prmValue, eSpeedUnits prmSourceUnitType, eSpeedUnits prmTargetUnitType)
        {
            // Every conversion goes to or from M_SEC. Two other units, such as KM_H and MILE_H,
            // return the input unchanged, and so does any unit missing from the switches. For
            // example, 10 M_SEC becomes 36 KM_H, about 22.37 MILE_H (10 / 0.447) and 32.808
            // FEET_SEC.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                if (prmSourceUnitType == eSpeedUnits.M_SEC)
                {
                    switch (prmTargetUnitType)
                    {
                        case eSpeedUnits.MILE_H:
                            result = prmValue / (0.447);
                            break;
                        case eSpeedUnits.KM_H:
                            result = prmValue * (3.6);
                            break;
                        case eSpeedUnits.FEET_SEC:
                            result = prmValue * (3.2808);
                            break;
                        case eSpeedUnits.Feetperhour:
                            result = prmValue * (196.848);
                            break;
                    }
                }
                else if (prmTargetUnitType == eSpeedUnits.M_SEC)
                {
                    switch (prmSourceUnitType)
                    {
                        case eSpeedUnits.MILE_H:
                            result = prmValue * (0.447);
                            break;
                        case eSpeedUnits.KM_H:
                            result = prmValue / (3.6);
                            break;
                        case eSpeedUnits.FEET_SEC:
                            result = prmValue / 3.2808;
                            break;
                        case eSpeedUnits.Feetperhour:
                            result = prmValue / 196.848;
                            break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Pressure Conversion Formulas
        /// </summary>
        /// <param name="prmValue"></param>
        /// <param name="prmSourceUnitType"></param>
        /// <param name="prmTargetUnitType"></param>
        /// <returns></returns>
        public static double ConvertPressure(double prmValue, ePressureUnits prmSourceUnitType, ePressureUnits prmTargetUnitType)
        {
            // Converts only between PASCAL and one other unit; pairs without PASCAL, and equal
            // units, return the input. Because prmValue is a value parameter, the clamping below
            // changes only the local copy, not the caller's variable.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                // From PASCAL, negative readings become 0 and the product is rounded to two places
                // for MILIBAR and three places for the other units. For example, 100 Pa gives
                // 0.999 INWC, 0.401 InHg, 1.02 MMWC and 10.2 MILIBAR (10.197 rounded).
                if (prmSourceUnitType == ePressureUnits.PASCAL)
                {
                    if (prmValue < 0)
                    {
                        prmValue = 0;
                    }
                    switch (prmTargetUnitType)
                    {
                        case ePressureUnits.INWC:
                            result = Math.Round((prmValue * (0.00999)), 3); //Before changes of format was 0.00376; because we want to known the delta we changed the formula
                            break;
                        case ePressureUnits.InHg:
                            result = Math.Round((prmValue * (0.0040147)), 3);
                            break;
                        case ePressureUnits.MMWC:
                            result = Math.Round((prmValue * (0.010197)), 3);
                            break;
                        case ePressureUnits.MILIBAR:
                            result = Math.Round((prmValue * (0.10197)), 2);
                            break;
                        case ePressureUnits.PSI:
                            result = C_IgnoredValue;
                            break;
                    }
                }
                else if (prmTargetUnitType == ePressureUnits.PASCAL) //Add bounds to value of millibar because once = C_IgnoredValue?
                {
                    // Into PASCAL, the source value is clamped to the range 0 to 830 in its own
                    // unit and then divided by that unit's factor. For example, 1 INWC gives about
                    // 100.1 Pa, 5 MILIBAR about 49.03 Pa, and 900 INWC is clamped to 830 first.
                    if (prmValue < 0)
                    {
                        prmValue = 0;
                    }
                    else if (prmValue > 830)
                    {
                        prmValue = 830;
                    }
                    switch (prmSourceUnitType)
                    {
                        case ePressureUnits.INWC:
                            if ((prmValue / 0.00999) > 0.5) // There is an edge behaviour in the convertion - close values to zerom map to the maximum value of 830
                            {
                                result = 0.004995;
                            }
                            result = (prmValue) / (0.00999);
                            break;
                        case ePressureUnits.InHg:
                            if ((prmValue / 0.0040147) > 0.5) // There is an edge behaviour in the convertion - close values to zerom map to the maximum value
                            { result = 0.00200735; }
                            result = (prmValue) / (0.0040147);
                            break;
                        case ePressureUnits.MMWC:
                            if ((prmValue / 0.010197) > 0.5) // There is an edge behaviour in the convertion - close values to zerom map to the maximum value
                            { result = 0.0050985; }
                            result = (prmValue) / (0.010197);
                            break;
                        case ePressureUnits.MILIBAR:
                            if ((prmValue / 0.10197) > 0.5) // There is an edge behaviour in the convertion - close values to zerom map to the maximum value
                            { result = 0.050985; }
                            result = (prmValue) / (0.10197);
                            break;
                        case ePressureUnits.PSI:
                            result = C_IgnoredValue;
                            break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Scales by a factor alpha chosen from the target unit argument alone; the source unit
        /// does not affect the result. Values go to the user via v·0.5/548·alpha and back via 0.95
        /// + v·1096/alpha. The double ConvertUnitValue never passes C_IgnoredValue here.
        /// </summary>
        public static double ConvertPressureAC2000(double prmValue, ePressureUnits prmSourceUnitType, ePressureUnits prmTargetUnitType, eDataDirection prmDirection) // Formula validated on database
        {
            // Device Read entity:100 value:1k
            double result = prmValue;
            // Alpha stays 0 for a target unit with no case, such as PSI. In that case ToUser
            // always yields 0, and a positive value coming from the user divides by zero to
            // positive infinity, which the cap below turns into 613.
            double alpha = 0;
            switch (prmTargetUnitType)
            {
                case ePressureUnits.INWC:
                    alpha = 2.49;
                    break;
                case ePressureUnits.InHg:
                    alpha = 1;
                    break;
                case ePressureUnits.PASCAL:
                    alpha = 249.08;
                    break;
                case ePressureUnits.MMWC:
                    alpha = 2.54;
                    break;
                case ePressureUnits.MILIBAR:
                    alpha = 25.4;
                    break;
            }
            if (prmDirection == eDataDirection.ToUser)
            {
                // For example, 1096 with a PASCAL target gives 1096·0.5/548 = 1, times 249.08 =
                // 249.08. The string overload then floors that to 249.
                result = ((prmValue * 0.5) / 548) * alpha;
            }
            else
            {
                // For example, 1 with an INWC target gives 0.95 + 1096/2.49, about 441.1. Any
                // result above 613 is capped at 613, and there is no lower bound.
                result = (0.95+(prmValue * 548 * 2) / (alpha));
                if (result > 613)
                {
                    result = 613; //Set to maxium value of 613
                }
            }


            return result;
        }

        /// <summary>
        /// To match an application software obtained behaviour
        /// </summary>
        /// <returns></returns>
        public static double ConvertWaterPressure(double prmValue, eLengthUnits prmSourceUnitType, eLengthUnits prmTargetUnitType)
        {
            // Only the METERIC to NON_METRIC pair converts. Dividing by 0.00001 and then
            // multiplying by 0.0001450377378 amounts to a factor of about 14.5038, so 1 becomes
            // about 14.5038, and the reverse turns 14.5038 back into about 1. Equal units, or any
            // other pair, return the input.
            double result = prmValue;
            if (prmSourceUnitType != prmTargetUnitType)
            {
                if (prmValue == 0) // edge behaviour - to keep 0 a 0 if the value is zero
                {
                    //nothing to do return 0 
                    return result; 

                }
                if (prmSourceUnitType == eLengthUnits.METERIC && prmTargetUnitType == eLengthUnits.NON_METRIC) // From meter to feet
                {
                    result = prmValue / 0.00001d * 0.0001450377378;
                }
                else if (prmSourceUnitType == eLengthUnits.NON_METRIC && prmTargetUnitType == eLengthUnits.METERIC) // From feet to meter
                {
                    result = prmValue * 0.00001d  / 0.0001450377378;
                }
             }


            return result;
        }

       #endregion Conversion Formulas
    }
}
