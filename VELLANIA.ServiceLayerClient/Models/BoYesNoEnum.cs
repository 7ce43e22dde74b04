/*
 * Two-valued flag with tNO as 0 and tYES as 1.
 */
namespace VELLANIA.ServiceLayerClient.Models
{
    public enum BoYesNoEnum
    {
        tNO = 0,
        tYES = 1
    }
}
