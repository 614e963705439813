using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using PubnubApi;

namespace PubNubMessaging.Core
{
    /// <summary>
    /// Extends the Pubnub API.
    /// </summary>
    public static class PubnubExt
    {
        /// <summary>
        /// Takes the result from a call to Pubnub.Subscribe and deserializes it to the typed DataType.
        /// </summary>
        public static T DeserializeSubscribeResult<T>(this Pubnub p, string result)
        {
            // Null, empty and whitespace-only input, an empty or null first element, and a failed
            // conversion all end in default(T), so callers cannot tell these cases apart.
            if (!string.IsNullOrEmpty(result))
            {
                if (!string.IsNullOrEmpty(result.Trim()))
                {
                    List<object> res = p.JsonPluggableLibrary.DeserializeToListOfObject(result);
                    if (res != null && res.Count > 0)
                    {
                        var thisobj = res[0];  // res[0] due to subscribe toplevel list index is irrelevant
                        if (thisobj != null)
                        {
                            // The first element is written back to JSON with Pubnub's own
                            // serializer, then read into T with Newtonsoft.Json, so T only has to
                            // match the JSON shape.
                            var json = p.JsonPluggableLibrary.SerializeToJsonString(thisobj);

                            try
                            {
                                // A mismatch between the JSON and T is swallowed here and falls
                                // through to default(T).
                                return JsonConvert.DeserializeObject<T>(json);
                            }
                            catch (Exception)
                            {
                                // Silence Error Message
                            }
                        }
                    }
                }
            }
            return default(T);
        }
    }
}
