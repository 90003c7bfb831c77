/*
 * Higher-level search contract taking a query model, plus hit counting.
 */
using System;
using Models;
using Models.Classification;

namespace Browser.Infrastructure
{
	public interface ISearchService
	{
		IResultsModel Search(ISearchModel query);
		UInt64 Count(string collectKeyword, SelectionsModel collectSelections);
	}
}
