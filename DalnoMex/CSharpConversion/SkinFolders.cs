/*
 * Folder ids start at 1 with Velvono and run through CommonCursors at 6.
 */
namespace DalnoMex
{
    public enum SkinFolders
    {
        Velvono=1,
        Jalbera,
        CommonIcons,
        CommonImages,
        CommonAudio,
        CommonCursors,

    }
}
