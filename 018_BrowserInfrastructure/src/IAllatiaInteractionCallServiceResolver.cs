/*
 * Callback that the Allatia proxy invokes when it aborts after a failed call.
 */
using System;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace Browser.Infrastructure
{
	public interface IAllatiaInteractionCallServiceResolver
	{
		void OnAbort(Exception ex);
	}
}
