using Newtonsoft.Json;
using System;
using Microsoft.WindowsAzure.MobileServices;

namespace Quararex.Azure
{
    public class TodoItem
    {
        string id;
        string text;
        bool done;

        [JsonProperty(PropertyName = "id")]
        public string Id
        {
            get { return id; }
            set { id = value; }
        }

        [JsonProperty(PropertyName = "text")]
        public string Text
        {
            get { return text; }
            set { text = value; }
        }

        /// <summary>
        /// The property is called Done here, but on the wire it is named "complete".
        /// </summary>
        [JsonProperty(PropertyName = "complete")]
        public bool Done
        {
            get { return done;  }
            set { done = value; }
        }

        [Version]
        public string Version { get; set; }
    }
}
