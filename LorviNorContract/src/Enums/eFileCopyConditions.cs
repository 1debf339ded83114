namespace LorviNor.Contract.Enums
{
    public enum eFileCopyConditions
    {
        Always,
        IfNewer,
        ChecksumDiff,
        ConditionalCopy
    }
}
