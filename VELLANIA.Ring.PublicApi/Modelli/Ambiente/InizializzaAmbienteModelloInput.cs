/*
 * Input to Ambiente.Inizializza; all three properties must be set, and both strings must be
 * non-blank.
 */
using SAPbobsCOM;

namespace VELLANIA.Ring.PublicApi.Modelli.Ambiente
{
    public class InizializzaAmbienteModelloInput
    {
        public Company SboCompany { get; set; }
        public string InstallationId { get; set; }
        public string SystemId { get; set; }
    }
}
