/*
 * Contract for handling failures: SOAP login faults with a bool result, ExceptionInformation from
 * the service, series refresh errors that can be silent, and context-read errors.
 */
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using System;
using System.Web.Services.Protocols;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public interface IErrorHandler
    {
        bool HandleLoginExceptions(SoapException soapException);
        void HandleMagellanErrorInformation(ExceptionInformation exceptionInformation);
        void HandleMagellanSeriesRefreshError(Exception exception, bool silently);
        void HandleMagellanGetContextError(Exception exception);
    }
}
