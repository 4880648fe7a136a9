/*
 * Holds the id, version, date and title of a unit of work as a plain data class, whose JSON names
 * come from the attributes below rather than the property names.
 */
#region

using Newtonsoft.Json;
using System;

#endregion

namespace Quararex.Azure
{
    /// <summary>
    /// Основание для единиц работы.
    /// </summary>
    public class WorkMetadata
    {
        #region Свойства объекта

        #region Id
        private string id;
        [JsonProperty(PropertyName = "id")]
        public string Id
        {
            get 
            { 
                return this.id; 
            }

            set 
            { 
                this.id = value; 
            }
        }
        #endregion

        #region Version
        /// <summary>
        /// The Version attribute ties this to the table's system version column, which the Mobile
        /// Services client uses for optimistic concurrency on updates.
        /// </summary>
        [Microsoft.WindowsAzure.MobileServices.Version]
        public string Version
        {
            get;
            set;
        }
        #endregion

        #region Date
        private DateTime date;
        /// <summary>
        /// The stored key is "dtDate", so renaming the property leaves the JSON field unchanged.
        /// </summary>
        [JsonProperty(PropertyName = "dtDate")]
        public DateTime Date
        {
            get { return date; }
            set { this.date = value; }
        }
        #endregion

        #region Title
        private string title;
        [JsonProperty(PropertyName = "dtTitle")]
        public string Title
        {
            get { return this.title; }
            set { this.title = value; }
        }
        #endregion Title

        #endregion Свойства объекта
    }
}
