/*
 * Creates a ServiceLayerConnection from the base URL and certificate setting in
 * ParametriServiceLayer, plus the given credentials, company database and optional timeout.
 */
using System;
using static VELLANIA.Ring.BO.Parametri;
using VELLANIA.ServiceLayerClient.Connection;

namespace VELLANIA.Ring.DAL.SL
{
    public static class ConnectionHelper
    {
        public static ServiceLayerConnection BuildNewConnection(ParametriServiceLayer parametriSL, string userName, string password, string companyDb, TimeSpan? timeout = null)
        {
            // A null parametriSL throws NullReferenceException here, before any connection is
            // made.
            return new ServiceLayerConnection(parametriSL.BaseUrl, userName, password, companyDb, timeout)
            {
                IgnoreCertificateValidation = parametriSL.IgnoraValidazioneCertificatoSSL
            };
        }
    }
}
