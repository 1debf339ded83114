/*
 * Orders two objects by numeric value for sorting, either the objects themselves or, when a member
 * name was given, that public field or property read through reflection on each object's own type.
 * Nulls come first, and both values are converted to double before comparing.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace  DalnoMex
{
    public class object_comparer : IComparer<object>
    {
        private readonly string compered_member;
        /// <summary>
        /// Scratch values overwritten by every Compare call rather than kept between calls.
        /// </summary>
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
            // A null sorts before any non-null object, and two nulls are equal.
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
                    x_val = null;
                    y_val = null;
                    if (y.GetType().GetFields().Length != 0 || y.GetType().GetProperties().Length != 0)
                    {
                        Type yType = y.GetType();
                        Type xType = x.GetType();

                        // If more than one member carries the name, the last one listed wins; if
                        // none does, the value stays null.
                        foreach (MemberInfo member in yType.GetMembers())
                        {
                            if (member.Name == this.compered_member && (member is FieldInfo || member is PropertyInfo))
                                y_val = GetMemberValue(member, y);
                        }

                        foreach (MemberInfo member in xType.GetMembers())
                        {
                            if (member.Name == this.compered_member && (member is FieldInfo || member is PropertyInfo))
                                x_val = GetMemberValue(member, x);
                        }

                    }
                }
                else
                {
                    x_val = x;
                    y_val = y;
                }
                // A null value converts to 0, so a missing member compares equal to zero; for
                // example, x value 3 and y value 2.5 give 1.
                if (Convert.ToDouble(x_val) > Convert.ToDouble(y_val))
                {
                    return 1;
                }
                else if (Convert.ToDouble(x_val) < Convert.ToDouble(y_val))
                {
                    return -1;
                }
                else
                {
                    return 0;
                }
            }
        }

        private static object GetMemberValue(MemberInfo member, object obj)
        {
            FieldInfo field = member as FieldInfo;
            if (field != null)
                return field.GetValue(obj);
            PropertyInfo prop = member as PropertyInfo;
            // Indexed properties need arguments, so they yield null like a missing member.
            if (prop != null && prop.GetIndexParameters().Length == 0)
                return prop.GetValue(obj, null);
            return null;
        }
    }
}
