/*
 * Implements the Allatia database contract on the client side by forwarding each interface method
 * through the base class's CallService against a local named-pipe endpoint, so every call opens
 * and closes its own channel. Failures reach the injected resolver through OnAbort. If the
 * resolver does not throw, a failed call returns the type's default, such as 0 from Test or null
 * from LoadSeries.
 */
using System;
using System.Collections.Generic;

using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace Browser.Infrastructure
{
	public class AllatiaInteractionServiceProxy : AllatiaServiceProxy<IServiceGARRALINDatabaseAllatia>, IServiceGARRALINDatabaseAllatia
	{
		private readonly IAllatiaInteractionCallServiceResolver _resolver;

		public AllatiaInteractionServiceProxy(IAllatiaInteractionCallServiceResolver resolver)
			: base("net.pipe://localhost/EViewsDataNavigation/AllatiaInteractionService")
		{
			_resolver = resolver;
		}

		/// <summary>
		/// Invoked by the base class only when it discards a live channel factory, so the resolver
		/// decides whether the failure is reported, rethrown or ignored.
		/// </summary>
		protected override void OnAbort(Exception ex)
		{
			_resolver.OnAbort(ex);
		}

		public long Test()
		{
			return CallService(s => s.Test());
		}

		public ImportToEViewsResult LoadSeries(IList<EViewsTimeSeriesDTO> series)
		{
			return CallService(s => s.LoadSeries(series));
		}

		public void ShowDatabase()
		{
			CallService(s => s.ShowDatabase());
		}

		public AllatiaSetContextResult SetMnemonicPreference(MnemonicPreference mnemonicPreference)
		{
			return CallService(s => s.SetMnemonicPreference(mnemonicPreference));
		}

		public AllatiaGetContextResult GetMnemonicPreference()
		{
			return CallService(s => s.GetMnemonicPreference());
		}
	}
}
