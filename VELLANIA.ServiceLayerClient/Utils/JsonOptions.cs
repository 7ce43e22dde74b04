using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

namespace VELLANIA.ServiceLayerClient.Utils
{
    /// <summary>
    /// Shared Newtonsoft.Json serialization settings used by all Service Layer clients.
    /// </summary>
    internal static class JsonOptions
    {
        /// <summary>
        /// One shared instance; changing a setting here changes every serializer and deserializer
        /// in the client. Nulls are omitted on write and unknown JSON members are ignored on read.
        /// </summary>
        public static readonly JsonSerializerSettings SerializerSettings = new JsonSerializerSettings
        {
            NullValueHandling = NullValueHandling.Ignore,
            MissingMemberHandling = MissingMemberHandling.Ignore,
            ContractResolver = new DefaultContractResolver
            {
                NamingStrategy = new DefaultNamingStrategy() // Mantener nombres como definidos en C#
            }
        };
    }
}
