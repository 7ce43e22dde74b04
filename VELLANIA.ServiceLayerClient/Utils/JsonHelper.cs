using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

namespace VELLANIA.ServiceLayerClient.Utils
{
    /// <summary>
    /// Convenience wrapper around <see cref="JsonConvert"/> that honors the
    /// shared <see cref="JsonOptions.SerializerSettings"/> configuration.
    /// </summary>
    internal static class JsonHelper
    {
        /// <summary>
        /// Settings are shared, so null properties are left out of the output; a model cannot send
        /// an explicit null through this helper.
        /// </summary>
        public static string Serialize(object value) =>
            JsonConvert.SerializeObject(value, JsonOptions.SerializerSettings);

        public static T Deserialize<T>(string json) =>
            JsonConvert.DeserializeObject<T>(json, JsonOptions.SerializerSettings);
    }
}
