/*
 * Resolver that ignores every abort, so failed calls just return defaults.
 */
using System;

namespace Browser.Infrastructure
{
	public class DoNothingAllatiaInteractionCallServiceResolver : IAllatiaInteractionCallServiceResolver
	{
		public void OnAbort(Exception ex)
		{
		}
	}
}
