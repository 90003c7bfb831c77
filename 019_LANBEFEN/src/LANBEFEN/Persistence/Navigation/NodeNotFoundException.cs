namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// Thrown when a classification tree has no node with the id asked for.
    /// </summary>
    public class NodeNotFoundException : ItemNotFoundException
    {
        public NodeNotFoundException(string message) : base(message) { }
    }
}
