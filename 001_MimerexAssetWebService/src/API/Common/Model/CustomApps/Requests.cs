namespace Mimerex.API.Common.Model.CustomApps.Requests
{
    public class IsInterfaceActivatedRequest
    {
        public string Name { get; set; }
    }

    public class OnObjectPropertyModifyingRequest
    {
        public int PropertyId { get; set; }
        public int PersonId { get; set; }
        public string NewValue { get; set; }
    }

    public class OnObjectPropertyModifiedRequest
    {
        public int PropertyId { get; set; }
        public int PersonId { get; set; }
    }

    public class OnObjectMovingRequest
    {
        public int ObjectId { get; set; }
        public int NewParentObjectId { get; set; }
        public int PersonId { get; set; }
    }

    public class OnObjectMovedRequest
    {
        public int ObjectId { get; set; }
        public int OldParentObjectId { get; set; }
        public int PersonId { get; set; }
    }

    public class OnTicketChangedRequest
    {
        public int TicketId { get; set; }
        public int PersonId { get; set; }
        public string Properties { get; set; }
    }
}
