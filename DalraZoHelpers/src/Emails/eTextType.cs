/*
 * Email text formats; values start at 1, so default(eTextType) is 0, an unnamed value.
 */
namespace DalraZo.Helpers.Emails
{
    public enum eTextType
    {
        Text = 1,
        Html = 2
    }
}
