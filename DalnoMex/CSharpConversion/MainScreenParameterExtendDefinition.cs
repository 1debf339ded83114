using System;
using System.Collections.Generic;
using System.Linq;

namespace DalnoMex
{
    public class  MainScreenParameterExtendDefinition
    {
        public MainScreenParametersKeys Key;
        public string Name;
        public List<string> AllLanguageNames;
        public bool DisplayStatus;
        public int IndexInGrid;
        public bool AllwayDisplay;  // האם להציג משתנה תמיד או לפי צורך כגון: אם הפרמטר שייך לנגרר או קבוצה
        public bool IsRelevent;     // האם המשתנה רלוונטי לשיטת ההיגוי הנוכחית, לפי פרמטר במבנה השני של פרמטרי המערכת
        public string ReleventInfo;
        public ParameterTable Table;
        public ParameterType Type;

        /// <summary>
        /// Values of the parameter, keyed by controller number.
        /// </summary>
        private readonly SortedList <byte, Object>  ValuesList;
        public FieldMetaData ParameterMetaData;
        public string Category;
        public short Position;
        public string Title;
        public string Icon;
        public string ShortKeyName;
        public MDT_UnitTypes UnitType;

        public  MainScreenParameterExtendDefinition()
        {
            ValuesList =  new SortedList<byte, Object>();
            ParameterMetaData = default(FieldMetaData);
        }
        public Object get_Value(byte controllerNumber)
        {
            if (ValuesList.Keys.Contains(controllerNumber))
            {
                return ValuesList[controllerNumber];
            }
            else return "";
        }
        public void   set_Value(byte controllerNumber, object value)
        {
            try
            {
                if (ValuesList.Keys.Contains(controllerNumber))
                {
                    ValuesList[controllerNumber] = value;
                }
                else
                {
                    ValuesList.Add(controllerNumber, value);
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
