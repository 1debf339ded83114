/*
 * Turns an XML table description into metadata. TableMetaData reads a Property element for the
 * table's identity and size, then converts each row element into a RowMetaData through ToRowData.
 * The XAttribute extensions do the parsing: the plain ones throw on a missing or malformed value,
 * and the OrZero ones return 0 instead. ToRowData picks a RowMetaData<T> from the row's DataType
 * text. Any row it cannot build becomes null and is dropped from Rows, so a bad row shortens the
 * list instead of failing the whole table.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using Base.Extensions;

namespace Element.Common.Models
{
    internal static class TableExtensions
    {
        public static int ToInt(this XAttribute attr) => int.Parse(attr?.Value);
        public static float ToFloat(this XAttribute attr) => float.Parse(attr?.Value, CultureInfo.InvariantCulture);
        /// <summary>
        /// A value containing "0x" is read as hexadecimal through Convert.ToInt64, formatted with
        /// two decimals and parsed back: "0x1A" becomes "26.00" and then 26.0. Any other value is
        /// parsed directly, so a missing attribute throws.
        /// </summary>
        public static double ToDouble(this XAttribute attr) => double.Parse(attr?.Value.Contains("0x") == true ? Convert.ToInt64(attr?.Value, 16).ToString("#0.00", CultureInfo.InvariantCulture) : attr?.Value, CultureInfo.InvariantCulture);
        public static short ToShort(this XAttribute attr) => short.Parse(attr?.Value);
        public static ushort ToUShort(this XAttribute attr) => ushort.Parse(attr?.Value);
        public static long ToLong(this XAttribute attr) => long.Parse(attr?.Value);
        public static ulong ToULong(this XAttribute attr) => ulong.Parse(attr?.Value);
        public static byte ToByte(this XAttribute attr) => byte.Parse(attr?.Value);
        /// <summary>
        /// Returns null only when the attribute is absent; a value that is present but non-numeric
        /// still throws.
        /// </summary>
        public static int? ToNullableInt(this XAttribute attr) => attr != null && attr.Value != null ? int.Parse(attr.Value) : (int?)null;

        /// <summary>
        /// The OrZero variants return 0 for a missing, empty, out-of-range or non-numeric value, so
        /// callers cannot tell those apart from a real 0. Example: "70000" overflows ushort and
        /// yields 0.
        /// </summary>
        public static ushort ToUShortOrZero(this XAttribute attr)
        {
            ushort output;
            return ushort.TryParse(attr?.Value, out output) ? output : (ushort)0;
        }

        public static ulong ToULongOrZero(this XAttribute attr)
        {
            ulong output;
            return ulong.TryParse(attr?.Value, out output) ? (ulong)output : (ulong)0;
        }

        public static long ToLongOrZero(this XAttribute attr)
        {
            long output;
            return long.TryParse(attr?.Value, out output) ? output : (long)0;
        }

        public static byte ToByteOrZero(this XAttribute attr)
        {
            byte output;
            return byte.TryParse(attr?.Value, out output) ? output : (byte)0;
        }

        /// <summary>
        /// Builds typed metadata for one row element, choosing the generic type from DataType. Any
        /// exception inside returns null, which TableMetaData filters out. A row missing ArraySize,
        /// MinValue or MaxValue, or holding one that cannot be parsed, is therefore dropped.
        /// DefaultValue is strict for int, float and short, but falls back to 0 for unsigned short,
        /// long, unsigned long and char.
        /// </summary>
        public static RowMetaData ToRowData(this XElement xml)
        {
            try
            {
                var type = xml.Attribute("DataType")?.Value;
                var name = xml.Attribute("Name")?.Value;
                var unitType = xml.Attribute("UnitType")?.Value;
                var arraySize = xml.Attribute("ArraySize").ToInt();
                var format = xml.Attribute("Format")?.Value;
                var defaultValue = xml.Attribute("DefaultValue")?.Value;
                var minValue = xml.Attribute("MinValue")?.Value;
                var maxValue = xml.Attribute("MaxValue")?.Value;
                var naValue = xml.Attribute("NA_Value")?.Value;
                // Only the literal text -1, after trimming, marks the absence of a default. A
                // missing DefaultValue gives null, which differs from "-1", so it counts as having
                // one.
                bool hasDefaule = defaultValue?.Trim() != "-1";
                // Custom validation is on when either bound is not -1. Example: MinValue "-1" with
                // MaxValue "100" gives true; both "-1" gives false.
                bool customValidation = (minValue?.Trim() != "-1" || maxValue?.Trim() != "-1");
                // Matching uses the exact DataType text and is case-sensitive. Unknown types, or a
                // missing DataType, return null and the row is dropped.
                switch (type)
                {
                    case "int":
                        return new RowMetaData<int>(name, arraySize, type, unitType, format, naValue)
                        {
                            MinValue = xml.Attribute("MinValue").ToDouble(),
                            MaxValue = xml.Attribute("MaxValue").ToDouble(),
                            DefaultValue = xml.Attribute("DefaultValue").ToInt(),
                            MinValueStr = xml.Attribute("MinValue")?.Value,
                            MaxValueStr = xml.Attribute("MaxValue")?.Value,
                            DefaultValueStr = xml.Attribute("DefaultValue")?.Value,
                            HasDefault = hasDefaule,
                            CustomValidation = customValidation,
                            DisplayDataType = "UT_Number"
                        };
                    
                    // All these float variants yield the same RowMetaData<float>. The original
                    // DataType text is kept on the object, so a consumer can still tell
                    // short_m100_float from float.
                    case "float_F1":
                    case "float":
                    case "short_m100_float":
                        return new RowMetaData<float>(name, arraySize, type, unitType, format, naValue)
                        {
                            MinValue = xml.Attribute("MinValue").ToDouble(),
                            MaxValue = xml.Attribute("MaxValue").ToDouble(),
                            DefaultValue = xml.Attribute("DefaultValue").ToFloat(),
                            MinValueStr = xml.Attribute("MinValue")?.Value,
                            MaxValueStr = xml.Attribute("MaxValue")?.Value,
                            DefaultValueStr = xml.Attribute("DefaultValue")?.Value,
                            HasDefault = hasDefaule,
                            CustomValidation = customValidation,
                            DisplayDataType = "UT_Float"
                        };
                    // Built exactly like the float case above; only the DataType text differs.
                    case "short_m10_float":
                        return new RowMetaData<float>(name, arraySize, type, unitType, format, naValue)
                        {
                            MinValue = xml.Attribute("MinValue").ToDouble(),
                            MaxValue = xml.Attribute("MaxValue").ToDouble(),
                            DefaultValue = xml.Attribute("DefaultValue").ToFloat(),
                            MinValueStr = xml.Attribute("MinValue")?.Value,
                            MaxValueStr = xml.Attribute("MaxValue")?.Value,
                            DefaultValueStr = xml.Attribute("DefaultValue")?.Value,
                            HasDefault = hasDefaule,
                            CustomValidation = customValidation,
                            DisplayDataType = "UT_Float"
                        };
                    case "float_m100_float":
                        return new RowMetaData<float>(name, arraySize, type, unitType, format, naValue)
                        {
                            MinValue = xml.Attribute("MinValue").ToDouble(),
                            MaxValue = xml.Attribute("MaxValue").ToDouble(),
                            DefaultValue = xml.Attribute("DefaultValue").ToFloat(),
                            MinValueStr = xml.Attribute("MinValue")?.Value,
                            MaxValueStr = xml.Attribute("MaxValue")?.Value,
                            DefaultValueStr = xml.Attribute("DefaultValue")?.Value,
                            HasDefault = hasDefaule,
                            CustomValidation = customValidation,
                            DisplayDataType = "UT_Float"
                        };
                    
                    
                    
                    case "short":
                        return new RowMetaData<short>(name, arraySize, type, unitType, format, naValue)
                        {
                            MinValue = xml.Attribute("MinValue").ToDouble(),
                            MaxValue = xml.Attribute("MaxValue").ToDouble(),
                            DefaultValue = xml.Attribute("DefaultValue").ToShort(),
                            MinValueStr = xml.Attribute("MinValue")?.Value,
                            MaxValueStr = xml.Attribute("MaxValue")?.Value,
                            DefaultValueStr = xml.Attribute("DefaultValue")?.Value,
                            HasDefault = hasDefaule,
                            CustomValidation = customValidation,
                            DisplayDataType = "UT_Number"
                        };

                    // This case and the ones below use the OrZero parsers for DefaultValue, so a
                    // bad default gives 0 instead of dropping the row.
                    case "unsigned short":
                        return new RowMetaData<ushort>(name, arraySize, type, unitType, format, naValue)
                        {
                            MinValue = xml.Attribute("MinValue").ToDouble(),
                            MaxValue = xml.Attribute("MaxValue").ToDouble(),
                            DefaultValue = xml.Attribute("DefaultValue").ToUShortOrZero(),
                            MinValueStr = xml.Attribute("MinValue")?.Value,
                            MaxValueStr = xml.Attribute("MaxValue")?.Value,
                            DefaultValueStr = xml.Attribute("DefaultValue")?.Value,
                            HasDefault = hasDefaule,
                            CustomValidation = customValidation,
                            DisplayDataType = "UT_Number"
                        };

                    case "long":
                        return new RowMetaData<long>(name, arraySize, type, unitType, format, naValue)
                        {
                            MinValue = xml.Attribute("MinValue").ToDouble(),
                            MaxValue = xml.Attribute("MaxValue").ToDouble(),
                            DefaultValue = xml.Attribute("DefaultValue").ToLongOrZero(),
                            MinValueStr = xml.Attribute("MinValue")?.Value,
                            MaxValueStr = xml.Attribute("MaxValue")?.Value,
                            DefaultValueStr = xml.Attribute("DefaultValue")?.Value,
                            HasDefault = hasDefaule,
                            CustomValidation = customValidation,
                            DisplayDataType = "UT_Number"
                        };
                    case "unsigned long":
                        return new RowMetaData<ulong>(name, arraySize, type, unitType, format, naValue)
                        {
                            MinValue = xml.Attribute("MinValue").ToDouble(),
                            MaxValue = xml.Attribute("MaxValue").ToDouble(),
                            DefaultValue = xml.Attribute("DefaultValue").ToULongOrZero(),
                            MinValueStr = xml.Attribute("MinValue")?.Value,
                            MaxValueStr = xml.Attribute("MaxValue")?.Value,
                            DefaultValueStr = xml.Attribute("DefaultValue")?.Value,
                            HasDefault = hasDefaule,
                            CustomValidation = customValidation,
                            DisplayDataType = "UT_Number"
                        };

                    // char is stored as a byte, so its default must lie between 0 and 255.
                    // Anything else, including a negative number, becomes 0.
                    case "char":
                        return new RowMetaData<byte>(name, arraySize, type, unitType, format, naValue)
                        {
                            MinValue = xml.Attribute("MinValue").ToDouble(),
                            MaxValue = xml.Attribute("MaxValue").ToDouble(),
                            DefaultValue = xml.Attribute("DefaultValue").ToByteOrZero(),
                            MinValueStr = xml.Attribute("MinValue")?.Value,
                            MaxValueStr = xml.Attribute("MaxValue")?.Value,
                            DefaultValueStr = xml.Attribute("DefaultValue")?.Value,
                            HasDefault = hasDefaule,
                            CustomValidation = customValidation,
                            DisplayDataType = "UT_Number"
                        };
                    default:
                        return null;
                }
            }
            catch (Exception)
            {
                return null;
            }
        }
    }

    /// <summary>
    /// Non-generic base holding the fields every row has, so rows of different value types can
    /// share one List&lt;RowMetaData&gt;. Consumers reach the typed values by casting to
    /// RowMetaData&lt;T&gt;, and DataType tells which T ToRowData chose.
    /// </summary>
    public class RowMetaData
    {
        public RowMetaData(string name, int arrSize, string dataType, string unitType, string format, string naValue)
        {
            Name = name;
            ArraySize = arrSize;
            UnitType = unitType;
            DataType = dataType;
            Format = format;
            NaValue = naValue;
        }

        public string DefaultValueStr { get; set; }
        public string MaxValueStr { get; set; }
        public string MinValueStr { get; set; }
        public string Name { get; }
        public int ArraySize { get; }
        public string UnitType { get; }
        public string Format { get; }
        public string NaValue { get; }
        /// <summary>
        /// DataType keeps the raw XML text, while DisplayDataType is the coarser UT_Number or
        /// UT_Float set by ToRowData.
        /// </summary>
        public string DataType { get; set; }
        public string DisplayDataType { get; set; }

        public override string ToString() => "name: " + Name + " dataType: " +
               DataType + " ";
    }

    public class RowMetaData<T> : RowMetaData
    {
        public RowMetaData(string name, int arrSize, string dataType, string unit, string format, string naValue) : base(
            name, arrSize, dataType, unit, format, naValue)
        {
        }

        public double MinValue { get; set; }
        public double MaxValue { get; set; }
        public T DefaultValue { get; set; }
        public bool CustomValidation { get; set; }
        public bool HasDefault { get; set; }
    }

    public class TableMetaData
    {
        public string Name { get; set; }
        public int CommandID { get; set; }
        public int Size { get; set; }
        public int Version { get; set; }
        public string Attributes { get; set; }
        public string ArraySize { get; set; }
        public List<RowMetaData> Rows { get; }

        /// <summary>
        /// Reads table properties from the Property child. When that child is present, CommandID,
        /// Size and Version must be present too, or ToInt throws out of the constructor; without
        /// it, those stay null or 0. Attributes and ArraySize are optional and stay null when
        /// missing.
        /// </summary>
        public TableMetaData(XElement xml)
        {
            var propXml = xml.Element("Property");
            if (propXml != null)
            {
                Name = propXml.Attribute("Name")?.Value;
                CommandID = propXml.Attribute("CommandID").ToInt();
                Size = propXml.Attribute("Size").ToInt();
                Version = propXml.Attribute("Version").ToInt();
                var attrXml = propXml.Attribute("Attributes");
                if (attrXml != null) Attributes = attrXml.Value;
                var arrXml = propXml.Attribute("ArraySize");
                if (arrXml != null) ArraySize = arrXml.Value;
            }

            // Rows that ToRowData could not build come back null and are filtered out, so Rows can
            // be shorter than the number of row elements but never holds null.
            Rows = xml.DeepElements("Rows/row").Select(x => x.ToRowData()).Where(t => t != null).ToList();
        }
    }
}
