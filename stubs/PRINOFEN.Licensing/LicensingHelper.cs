// Stand-in for the licence server (PRINOFEN.Licensing). The real server can't be reached from here, so no key is
// ever accepted: every check fails and says why. The only way past the add-on's licence check stays the demo
// period that the add-on itself records at installation.
namespace PRINOFEN.Licensing
{
    public static class LicensingHelper
    {
        public static bool Verifica_Chiave_SAP(string chiave, string systemId, string installationId, int numeroUtenti, ref string errore)
        {
            errore = "il server delle licenze non è raggiungibile, nessuna chiave può essere verificata.";
            return false;
        }
    }
}
