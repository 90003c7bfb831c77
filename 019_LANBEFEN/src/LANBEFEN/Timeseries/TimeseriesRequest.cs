using System;
using System.Collections.Generic;

#pragma warning disable 1591

namespace LANBEFEN.Timeseries
{
    /// <summary>
    /// A batch of timeseries load requests
    /// </summary>
    [Serializable()]
    public class TimeseriesRequest
    {
        public TimeseriesLoadRequest[] Requests;
        public bool EvaluateFormulas;

        public TimeseriesRequest()
        {
        }
    }

    /// <summary>
    /// Range of original request indexes that were merged into one load request
    /// </summary>
    public class JoinedRequest
    {
        /// <summary>
        /// Both ends are inclusive indexes into the Requests array as it was before merging.
        /// </summary>
        public int startIndex;
        public int endIndex;

        public JoinedRequest(int start, int end)
        {
            startIndex = start;
            endIndex = end;
        }
    }

    /// <summary>
    /// A request batch whose neighboring single series requests can be merged
    /// </summary>
    [Serializable()]
    public class TimeseriesRequestJoinable : TimeseriesRequest
    {
        public TimeseriesRequestJoinable()
        {
        }

        /// <summary>
        /// Method: JoinNeigborLoadRequests - merges runs of adjacent single series requests having equal download parameters.
        /// </summary>
        /// <returns>The merged index ranges, or null when nothing was merged.</returns>
        public List<JoinedRequest> JoinNeigborLoadRequests()
        {
            // Throws if Requests is null. With zero or one request there is no neighbour to merge
            // with, so null is returned and Requests is left untouched.
            if (Requests.Length < 2)
                return null;

            List<TimeseriesLoadRequest> newRequests = new List<TimeseriesLoadRequest>();
            List<JoinedRequest> joined = null;

            for (int current = 0; current < Requests.Length; current++)
            {
                TimeseriesLoadRequest request = Requests[current];
                JoinedRequest join = null;
                TimeseriesLoadRequest combined = new TimeseriesLoadRequest();
                // The first request's Series object is reused, not copied, so the series added
                // below are appended to the original request's Series.
                combined.Series = request.Series;
                combined.Options = request.Options;

                // Only a request holding exactly one series can start a run. Multi-series requests
                // are passed through unchanged.
                if (request.Series.series.Count == 1)
                {
                    for (int next = current + 1; next < Requests.Length; next++)
                    {
                        TimeseriesLoadRequest neighbor = Requests[next];
                        // A run ends at the first neighbour that has more than one series or whose
                        // download parameters differ from the request that started the run.
                        if (neighbor.Series.series.Count != 1 || !request.Options.DownloadParamsEqual(neighbor.Options))
                            break;

                        if (join == null)
                            join = new JoinedRequest(current, next);

                        join.endIndex = next;
                        combined.Series.add(neighbor.Series);
                        // Moving the outer index forward skips the requests already absorbed. For
                        // example, with indexes 2, 3 and 4 merged, the next pass starts at 5 and
                        // the JoinedRequest reads (2,4).
                        current = next;
                    }
                }

                newRequests.Add(combined);

                if (join != null)
                {
                    if (joined == null)
                        joined = new List<JoinedRequest>();

                    joined.Add(join);
                }
            }

            // Requests is replaced only when at least one merge happened. Otherwise the caller
            // keeps the original array and gets null back.
            if (joined != null)
                Requests = newRequests.ToArray();

            return joined;
        }
    }
}
