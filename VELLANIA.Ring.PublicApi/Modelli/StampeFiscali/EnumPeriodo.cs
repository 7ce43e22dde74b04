/*
 * Print periods accepted by the API: twelve months, four quarters and the whole year, which
 * StampeFiscaliHelper maps to period codes.
 */
namespace VELLANIA.Ring.PublicApi.Modelli.StampeFiscali
{
    public enum EnumPeriodo
    {
        Gennaio,
        Febbraio,
        Marzo,
        Aprile,
        Maggio,
        Giugno,
        Luglio,
        Agosto,
        Settembre,
        Ottobre,
        Novembre,
        Dicembre,
        Trimestre1,
        Trimestre2,
        Trimestre3,
        Trimestre4,
        Anno
    }
}
