using System;

namespace Quararex.Azure
{
    /// <summary>
    /// Specifies a document. Represents table "Documents".
    /// </summary>
    public class Document
    {
        /// <summary>
        /// Gets or sets the primary key Id of the document. Readonly.
        /// </summary>
        public string Id { get; set; }
        /// <summary>
        /// Gets or sets the user key to identify a document for a specific account.
        /// </summary>
        public string UserKey { get; set; }
        /// <summary>
        /// Gets or sets the client's identifier. It's unique only in one session for an account that is logged in.
        /// </summary>
        public int ClientId { get; set; }
        /// <summary>
        /// Gets or sets the work client identifier, to assign this document to a work for offline-nature.
        /// </summary>
        public int WorkClientId { get; set; }
        /// <summary>
        /// Gets or sets the sort, to arrange a work along its sort. As default, it will be arranged along its creation date.
        /// </summary>
        public int Sort { get; set; }
        /// <summary>
        /// Gets or sets the Base64 data.
        /// </summary>
        public string Hyperlink { get; set; }
        /// <summary>
        /// Gets or sets the width of a document. Used for all document types.
        /// </summary>
        public int Width { get; set; }
        /// <summary>
        /// Gets or sets the height of a document. Used for all document types.
        /// </summary>
        public int Height { get; set; }
        /// <summary>
        /// Gets or sets the description of a document.
        /// </summary>
        public string Description { get; set; }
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
        /// <summary>
        /// Gets or sets the client's globally unique Id.
        /// </summary>
        public string BackendId { get; set; }
        /*
         * Foreign keys.
         */
        /// <summary>
        /// Gets or sets the work (foreign key) this document is assigned to.
        /// </summary>
        public string WorkId { get; set; }

        /*
         * Navigation properties
         */
        /// <summary>
        /// Gets or sets the work identified by WorkId.
        /// </summary>
        public virtual Work Work { get; set; }
    }
}
