/*
 * Request types stored in a single byte: none, get and update.
 */
namespace Velvono.Interfaces.Models
{
    public enum eRequestTypes : byte
    {
        RT_NONE	= 0x00,	
        RT_GET = 0x01,
        RT_UPDATE = 0x02	
    }
}
