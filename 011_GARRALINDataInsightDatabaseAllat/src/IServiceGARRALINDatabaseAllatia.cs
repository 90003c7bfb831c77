/*
 * Declares the WCF service operations: a test call, loading a list of series into EViews, showing
 * the database, and setting or reading the mnemonic preference. The preference calls report
 * failures through an error message and an exception in the returned result.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    [ServiceContract]
    public interface IServiceGARRALINDatabaseAllatia
    {
        [OperationContract]
        Int64 Test();

        [OperationContract]
        ImportToEViewsResult LoadSeries(IList<EViewsTimeSeriesDTO> series);

        [OperationContract]
        void ShowDatabase();

        [OperationContract]
        AllatiaSetContextResult SetMnemonicPreference(MnemonicPreference mnemonicPreference);

        [OperationContract]
        AllatiaGetContextResult GetMnemonicPreference();
    }
}
