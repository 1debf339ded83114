/*
 * Three severity levels numbered 1 to 3; zero, the default, names none of them.
 */
using System;

namespace LorviNor.Helpers.Logger
{
    [Serializable]
    public enum eErrorLevel
    {
        Fatal = 1,
        Restart = 2,
        Warning = 3
    }
}
