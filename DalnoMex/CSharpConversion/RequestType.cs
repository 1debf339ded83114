/*
 * Explicit request codes 1, 2 and 254, so the default 0 names no member.
 */
namespace DalnoMex
{
    public enum RequestType
    {
        INSPECT_PASSWORD=1,
        SKIP_PASSWORD=2,
        ATTENTION_ALL=254
    }
}
