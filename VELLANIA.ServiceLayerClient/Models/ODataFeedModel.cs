using System.Collections.Generic;
using Newtonsoft.Json;

namespace VELLANIA.ServiceLayerClient.Models
{
    /// <summary>
    /// Represents a single page of results returned by the Service Layer OData endpoint.
    /// </summary>
    public class ODataFeedModel<TList>
    {
        /// <summary>
        /// Gets or sets the @odata.context.
        /// </summary>
        [JsonProperty("@odata.context")]
        public string Context { get; set; }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        [JsonProperty("value")]
        public IList<TList> Value { get; set; }

        /// <summary>
        /// Total number of records available in the dataset when the <c>$count=true</c> query option is supplied.
        /// </summary>
        [JsonProperty("@odata.count")]
        public int? Count { get; set; }

        /// <summary>
        /// URL that can be used to request the next page of data when more records are available.
        /// </summary>
        [JsonProperty("@odata.nextLink")]
        public string NextLink { get; set; }

        /// <summary>
        /// Indicates whether another page of data is available on the Service Layer.
        /// </summary>
        public bool HasNextPage => !string.IsNullOrEmpty(NextLink);
    }
}
