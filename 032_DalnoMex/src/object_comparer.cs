using System;
using System.Collections.Generic;
using System.Reflection;

namespace  DalnoMex
{
    public class object_comparer : IComparer<object>
    {
        private readonly string compered_member;
        private object x_val, y_val;

        public object_comparer()
        {
            this.compered_member = "";
        }

        public object_comparer(string comper_member)
        {
            this.compered_member = comper_member;
        }

        public int Compare(object x, object y)
        {
            if (y == null && x == null)
            {
                return 0;
            }
            else if (y == null)
            {
                return 1;
            }
            else if (x == null)
            {
                return -1;
            }
            else
            {
                if (!string.IsNullOrEmpty(this.compered_member))
                {
                    if (y.GetType().GetFields().Length != 0)
                    {
                        Type yType = y.GetType();
                        Type xType = x.GetType();

                        foreach (MemberInfo member in yType.GetFields())
                        {
                            if (member.Name == this.compered_member)
                                y_val = ((FieldInfo)member).GetValue(y);
                        }

                        foreach (MemberInfo member in xType.GetFields())
                        {
                            if (member.Name == this.compered_member)
                                x_val = ((FieldInfo)member).GetValue(x);
                        }

                    }
                }
                else
                {
                    x_val = x;
                    y_val = y;
                }
                if ((double)x_val > (double)y_val)
                {
                    return 1;
                }
                else if ((double)x_val < (double)y_val)
                {
                    return -1;
                }
                else
                {
                    return 0;
                }
            }
        }
    }
}
