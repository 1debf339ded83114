using System;
using System.Collections.Generic;

namespace DalnoMex
{
    public struct FieldMetaData
    {
        public string FieldName; // Field Name
        /// <remarks>Controlling the row location</remarks>
        public short FieldRow;
        /// <remarks>Controlling the Column location</remarks>
        public short FieldColumn;
        /// <remarks>Controlling the from row location for table type elements</remarks>
        public short FromRow;
        /// <remarks>Controlling the to row location for table type elements</remarks>
        public short ToRow;
        /// <remarks>Controlling the from column location for table type elements</remarks>
        public short FromColumn;
        /// <remarks>Controlling the to Column location for table type elements</remarks>
        public short ToColumn;
        /// <remarks>Controlling the how the current value is displayed</remarks>
        public string DisplayFormat;
        /// <remarks>Controlling the how the editor is format</remarks>
        public string EditFormat;
        public object MinValue;                     // Mininum value of the field
        public object MaxValue;                     // Maximum value of the field
        public object DefaultValue;
        public MDT_DataTypes DataType;             // Data Type
        public MDT_FieldTypes FieldType;
        // Form Field Type
        public MDT_UnitTypes UnitType;
        public MDT_DeviceType DeviceType;             // Type of the device (Box, KeyPad, etc)
        public object KeyPadType;                   // Type of key pad (numeric, integer)
        /// KayPaddTitle only for old/compatible screeens
        public object KayPadTitle;                  // Title to be shows at top of the key pad 
        public object ListOfValues;                 // List of values (for Option/Combo Box values) .. Semicolon delimited
        /// <remarks>Controlling Read only logic</remarks>
        public bool IsReadOnly;                     // For ReadOnly values
        /// <remarks>Controlling mandatory field logic</remarks>
        public bool IsMandatory;                    // If the field is mandatory or not
        public string HeaderText;
        public string CaptionText;
        public MDT_TableTemplate TableTemplate;
        /// <remarks>Actual controller template</remarks>
        public MDT_ScreenTemplate ScreenTemplate;

        public void Copy(FieldMetaData src)
        {
            FieldName = src.FieldName;
            FieldRow = src.FieldRow;
            FieldColumn = src.FieldColumn;
            FromRow = src.FromRow;
            ToRow = src.ToRow;
            FromColumn = src.FromColumn;
            ToColumn = src.ToColumn;
            DisplayFormat = src.DisplayFormat;
            EditFormat = src.EditFormat;
            MinValue = src.MinValue;
            MaxValue = src.MaxValue;
            DefaultValue = src.DefaultValue;
            DataType = src.DataType;
            FieldType = src.FieldType;
            UnitType = src.UnitType;
            DeviceType = src.DeviceType;
            KeyPadType = src.KeyPadType;
            KayPadTitle = src.KayPadTitle;
            ListOfValues = src.ListOfValues;
            IsReadOnly = src.IsReadOnly;
            IsMandatory = src.IsMandatory;
            HeaderText = src.HeaderText;
            CaptionText = src.CaptionText;
            TableTemplate = src.TableTemplate;
            ScreenTemplate = src.ScreenTemplate;
        }
    }
}
