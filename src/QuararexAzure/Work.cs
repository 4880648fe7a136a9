/*
 * Entity for a single work record, mirrored by the mobile table client in WorkManager. It links to
 * its contact and to its documents, and it carries per-user scoping keys and backend bookkeeping
 * fields.
 */
namespace Quararex.Azure
{
    using System;
    using System.Collections.Generic;

    public class Work
    {
        public Work()
        {
            // The constructor starts Documents as an empty set, so callers can add to it without a
            // null check.
            this.Documents = new HashSet<Document>();
        }

        public string Id { get; set; }
        public int ClientId { get; set; }
        public string BackendId { get; set; }
        public Nullable<System.DateTimeOffset> Date { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public int Depth { get; set; }
        public string UserKey { get; set; }
        public byte[] Version { get; set; }
        public System.DateTimeOffset CreatedAt { get; set; }
        public Nullable<System.DateTimeOffset> UpdatedAt { get; set; }
        /// <summary>
        /// This flag is how deleted rows appear. GetUpdatedWorksAsync asks for them with
        /// IncludeDeleted so that callers can see the removals.
        /// </summary>
        public bool Deleted { get; set; }
        public string ContactId { get; set; }
        public Nullable<int> ContactClientId { get; set; }
        public string DateOfCreation { get; set; }
    
        public virtual Contact Contact { get; set; }
        public virtual ICollection<Document> Documents { get; set; }
    }
}
