/*
 * Converts the public API enums into the values the fiscal print services expect. A period becomes
 * a three-character code, and the date type becomes the business-object EnumTipoDataIVA. Both
 * methods throw ValidazioneException for a value outside the known members, so an out-of-range
 * integer cast to the enum is reported as a validation error.
 */
using VELLANIA.Ring.BO;
using VELLANIA.Ring.PublicApi.Eccezioni;
using VELLANIA.Ring.PublicApi.Modelli.StampeFiscali;

namespace VELLANIA.Ring.PublicApi.Helpers
{
    internal class StampeFiscaliHelper
    {
        /// <summary>
        /// Months map to M plus two digits, quarters to T plus two digits and the whole year to
        /// AAA; for example Marzo gives M03 and Trimestre2 gives T02.
        /// </summary>
        internal static string GetCodicePeriodoByEnumPeriodo(EnumPeriodo periodo)
        {
            switch (periodo)
            {
                case EnumPeriodo.Gennaio:
                    return "M01";
                case EnumPeriodo.Febbraio:
                    return "M02";
                case EnumPeriodo.Marzo:
                    return "M03";
                case EnumPeriodo.Aprile:
                    return "M04";
                case EnumPeriodo.Maggio:
                    return "M05";
                case EnumPeriodo.Giugno:
                    return "M06";
                case EnumPeriodo.Luglio:
                    return "M07";
                case EnumPeriodo.Agosto:
                    return "M08";
                case EnumPeriodo.Settembre:
                    return "M09";
                case EnumPeriodo.Ottobre:
                    return "M10";
                case EnumPeriodo.Novembre:
                    return "M11";
                case EnumPeriodo.Dicembre:
                    return "M12";
                case EnumPeriodo.Trimestre1:
                    return "T01";
                case EnumPeriodo.Trimestre2:
                    return "T02";
                case EnumPeriodo.Trimestre3:
                    return "T03";
                case EnumPeriodo.Trimestre4:
                    return "T04";
                case EnumPeriodo.Anno:
                    return "AAA";
                default:
                    throw new ValidazioneException("Periodo " + periodo.ToString() + " non supportato.");
            }
        }

        /// <summary>
        /// DataAllocazioneIVA maps onto the differently named DataAllocazione member.
        /// </summary>
        internal static EnumTipoDataIVA TipoDataApiToTipoData(EnumTipoData tipoDataApi)
        {
            switch (tipoDataApi)
            {
                case EnumTipoData.DataRegistrazione:
                    return EnumTipoDataIVA.DataRegistrazione;
                case EnumTipoData.DataAllocazioneIVA:
                    return EnumTipoDataIVA.DataAllocazione;
                default:
                    throw new ValidazioneException("TipoData " + tipoDataApi.ToString() + " non supportato.");
            }
        }
    }
}
