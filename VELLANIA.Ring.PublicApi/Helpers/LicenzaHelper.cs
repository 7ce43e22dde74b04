/*
 * Runs two licence checks in order: first the API licence against the stored InstallationId and
 * SystemId, then the user licence. The first failure throws LicenzaException with that service's
 * error text.
 */
using VELLANIA.Ring.PublicApi.Eccezioni;
using VELLANIA.Ring.Servizi;

namespace VELLANIA.Ring.PublicApi.Helpers
{
    internal class LicenzaHelper
    {
        internal static void VerificaLicenza()
        {
            if (!ServiziLicenza.ControllaLicenzaAPI(Ambiente.InstallationId, Ambiente.SystemId))
            {
                throw new LicenzaException(ServiziLicenza.ErroreLicenza);
            }
            if (!ServiziLicenzaUtente.ControllaLicenza())
            {
                throw new LicenzaException(ServiziLicenzaUtente.ErroreLicenza);
            }
        }
    }
}
