/*
 * Date type accepted by the fiscal prints, which StampeFiscaliHelper converts to EnumTipoDataIVA.
 */
namespace VELLANIA.Ring.PublicApi.Modelli.StampeFiscali
{
    public enum EnumTipoData
    {
        DataRegistrazione,
        DataAllocazioneIVA
    }
}
