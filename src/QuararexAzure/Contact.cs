using System;
using System.Collections.Generic;

namespace Quararex.Azure
{
    /// <summary>
    /// Specifies all informations about a contact. Represents table "Contacts".
    /// </summary>
    public class Contact
    {
        public Contact()
        {

            this.Works = new HashSet<Work>();

        }



        /// <summary>
        /// Gets or sets the primary key Id of a contact. Readonly.
        /// </summary>
        public string Id { get; set; }
        /// <summary>
        /// Gets or sets the user key to identify a contact for a specific account.
        /// </summary>
        public string UserKey { get; set; }
        /// <summary>
        /// Gets or sets the client's globally unique identifier.
        /// </summary>
        public string BackendId { get; set; }
        /// <summary>
        /// Gets or sets the client's identifier. It's unique only in one session for an account that is logged in.
        /// </summary>
        public int ClientId { get; set; }
        /// <summary>
        /// Gets or sets the forename of a contact.
        /// </summary>
        public string Forename { get; set; }
        /// <summary>
        /// Gets or sets the family name of a contact.
        /// </summary>
        public string Surname { get; set; }
        /*
         * Sync Columns. Version, CreatedAt, UpdatedAt.
         */
        /// <summary>
        /// Gets or sets the change number of an entity. Auto-set by backend.
        /// </summary>
        public byte[] Version { get; set; }
        /// <summary>
        /// Gets or sets the date of insertion. Auto-set by trigger.
        /// </summary>
        public DateTimeOffset CreatedAt { get; set; }
        /// <summary>
        /// Gets or sets the date of the last update. Auto-set by trigger.
        /// </summary>
        public DateTimeOffset? UpdatedAt { get; set; }
        /// <summary>
        /// Gets or sets a value indicating whether this entity was deleted.
        /// </summary>
        public bool Deleted { get; set; }

        //FOREIGN KEYS
        /// <summary>
        /// Gets or sets the works that are assigned to this contact.
        /// </summary>
        public virtual ICollection<Work> Works { get; set; }
    }
}
