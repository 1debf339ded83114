/*
 * Copies property values from one object onto another through TypeDescriptor, and holds a shared
 * static reference to the current clsLorviNorAPI object.
 */
using LorviNor;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace LorviNor
{
public static class clsGlobals
{
  public static clsLorviNorAPI CurrentLorviNorObj;
  public static object CopyProperties(object prmTarget, object prmSource)
    {
        IEnumerable<PropertyDescriptor> oTargetProperties = TypeDescriptor.GetProperties(prmTarget.GetType()).Cast<PropertyDescriptor>();
        IEnumerable<PropertyDescriptor> oSourceProperties = TypeDescriptor.GetProperties(prmSource.GetType()).Cast<PropertyDescriptor>();

        foreach (PropertyDescriptor oPropertyTarget in oTargetProperties)
        {
            // A target property is matched to a source property by exact name; target properties
            // with no match keep their values.
            PropertyDescriptor oPropertyToCopy = oSourceProperties.FirstOrDefault(prop => prop.Name == oPropertyTarget.Name);
            if (oPropertyToCopy != null)
            {

                object oValue = null;
                // Same name with a different type is skipped, so an int source and a long target
                // leave the target value as it was.
                if (oPropertyToCopy.PropertyType == oPropertyTarget.PropertyType)
                {
                    oValue = oPropertyToCopy.GetValue(prmSource);
                    oPropertyTarget.SetValue(prmTarget, oValue);
                }
            }
        }//foreach() ends
        return prmTarget;
    }
}
}
