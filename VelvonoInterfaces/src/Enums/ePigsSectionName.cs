/*
 * Sections of a pig operation, numbered in order from Hog at zero to Boar at five.
 */
namespace Velvono.Interfaces.Enums
{
    public enum ePigsSectionName
    {
        Hog =0,
        GDU,
        Gestation,
        Farrowing,
        Nursery,
        Boar
    }
}
