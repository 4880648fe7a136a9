/*
 * Plain data record placing one document on a plan, with its new width and height, position and
 * note. It refers to both the plan and the document twice, once by int client id and once by
 * string Id, and also holds the row's server columns and the UserKey and BackendId scope.
 */
using System;

namespace Quararex.Azure
{
    public class HangingPlanItem
    {
        public string Id { get; set; }

        public string UserKey { get; set; }

        public int ClientId { get; set; }

        public int HangingPlanClientId { get; set; }

        public int DocumentClientId { get; set; }

        public int NewWidth { get; set; }

        public int NewHeight { get; set; }

        public int PosX { get; set; }

        public int PosY { get; set; }

        public string Note { get; set; }

        public byte[] Version { get; set; }

        public DateTimeOffset CreatedAt { get; set; }

        public DateTimeOffset? UpdatedAt { get; set; }

        public bool Deleted { get; set; }

        public string BackendId { get; set; }

        public string HangingPlanId { get; set; }

        public string DocumentId { get; set; }
    }
}
