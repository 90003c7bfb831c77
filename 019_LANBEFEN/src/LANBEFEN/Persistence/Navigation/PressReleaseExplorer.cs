/*
 * Subclass of ExplorerBase that adds no members of its own.
 */
namespace LANBEFEN.Persistence.Navigation
{
    public class PressReleaseExplorer : ExplorerBase
    {
    }
}
