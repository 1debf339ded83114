namespace LorviNor.Contract.Enums
{
    // Firmware kinds an update package may carry under SystemServices\Firmware\<type>.
    public enum eFirmwareUpgradeTypes
    {
        PowerBoard = 1
    }
}
