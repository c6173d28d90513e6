#pragma warning disable 1591

namespace JalteVex
{
    using System.IO;
    using System.Runtime.Serialization.Json;
    using System.Text;

    /// <summary>
    /// Thin wrapper over DataContractJsonSerializer. Types need data-contract or serializable
    /// attributes unless the serializer can infer them.
    /// </summary>
    public class JsonHelper
    {
        public JsonHelper()
        {
        }

        /// <summary>
        /// Serialize an object to a JSON string
        /// </summary>
        public static string JsonSerialize<T>(T tp)
        {
            // Serializes with the declared type T, not the runtime type, so a derived instance
            // passed as its base type is written as the base type unless that type is declared as
            // known.
            var dataContractJsonSerializer = new DataContractJsonSerializer(typeof(T));
            var memoryStream = new MemoryStream();

            dataContractJsonSerializer.WriteObject(memoryStream, tp);
            // The serializer writes UTF-8, so the bytes decode directly into a string.
            string jsonSerialize = Encoding.UTF8.GetString(memoryStream.ToArray());

            memoryStream.Close();
            return jsonSerialize;
        }

        /// <summary>
        /// Deserialize a JSON string to an object
        /// </summary>
        public static T JsonDeserialize<T>(string jsonString)
        {
            var dataContractJsonSerializer = new DataContractJsonSerializer(typeof(T));
            // The string is encoded back to UTF-8 to match what JsonSerialize produces. Malformed
            // JSON or a type mismatch throws from ReadObject.
            var memoryStream = new MemoryStream(Encoding.UTF8.GetBytes(jsonString));
            var instance = (T)dataContractJsonSerializer.ReadObject(memoryStream);

            return instance;
        }

        /// <summary>
        /// Serialize an object to a JSON string
        /// </summary>
        public string iJsonSerialize<T>(T tp)
        {
            return JsonSerialize<T>(tp);
        }

        /// <summary>
        /// Deserialize a JSON string to an object
        /// </summary>
        public T iJsonDeserialize<T>(string jsonString)
        {
            return JsonDeserialize<T>(jsonString);
        }
    }
}
