/*
 * Lists the two result kinds, with Omr as an alias of OmrResult.
 */
namespace MidaTia
{
    public enum ResultDataType
    {
        OmrResult,
        Image,
        Omr = OmrResult
    }
}
