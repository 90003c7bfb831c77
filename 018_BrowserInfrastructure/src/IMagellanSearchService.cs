/*
 * Contract for keyword searches filtered by selections, for counting their hits, and for narrowing
 * an existing id list by keywords.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Models;
using Models.Classification;

namespace Browser.Infrastructure
{
	public interface IMagellanSearchService
	{
		IResultsModel Search(string keyword, SelectionsModel selections);
		UInt64 Count(string keyword, SelectionsModel selections);
		SortedSet<UInt64> SearchInResults(ArrayList ids, string keywords);
	}
}
