/*
 * Plain data record for a plan of a wall: its description, background colour index, wall width and
 * height, and the X and Y positions of a blue and a red helpline. It also carries the row's server
 * columns and the same UserKey and BackendId scoping that documents use.
 */
using System;

namespace Quararex.Azure
{
    public class HangingPlan
    {
        public string Id { get; set; }

        public string UserKey { get; set; }

        public int ClientId { get; set; }

        public string Description { get; set; }

        public int BackColorIndex { get; set; }

        public int WallWidth { get; set; }

        public int WallHeight { get; set; }

        public int HelplineBluePosX { get; set; }

        public int HelplineRedPosX { get; set; }

        public int HelplineRedPosY { get; set; }

        public int HelplineBluePosY { get; set; }

        public byte[] Version { get; set; }

        public DateTimeOffset CreatedAt { get; set; }

        public DateTimeOffset? UpdatedAt { get; set; }

        public bool Deleted { get; set; }

        public string BackendId { get; set; }
    }
}
