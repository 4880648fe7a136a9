using System;

namespace Quararex.Azure
{
    /// <summary>
    /// Contains all informations about an account. Represents table "Accounts".
    /// </summary>
    public class Account
    {
        /// <summary>
        /// Gets or sets the primary key Id of the account. Readonly.
        /// </summary>
        public string Id { get; set; }
        /// <summary>
        /// Gets or sets the username of the account.
        /// </summary>
        public string Username { get; set; }
        /// <summary>
        /// Gets or sets the first name of the account holder.
        /// </summary>
        public string FirstName { get; set; }
        /// <summary>
        /// Gets or sets the last name of the account holder.
        /// </summary>
        public string LastName { get; set; }
        /// <summary>
        /// Gets or sets the unique key identifying the account.
        /// </summary>
        public string QuararexWvKey { get; set; }
        /// <summary>
        /// Gets or sets the crypted Password.
        /// </summary>
        public string CloudUserKey { get; set; }
        /// <summary>
        /// Gets or sets a value indicating whether this cloud account was blacklisted.
        /// </summary>
        public bool Blacklist { get; set; }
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
    }
}
