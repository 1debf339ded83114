/*
 * Names four table reading stages, from READING_DATA at 0 to TRANSMITING_SET_POINT_DATA at 3.
 */
namespace DalnoMex
{
    public enum ReadingTableProcessStage
    {
        READING_DATA,
        TRANSMITING_DATA,
        READING_SET_POINT_DATA,
        TRANSMITING_SET_POINT_DATA
    }
}
