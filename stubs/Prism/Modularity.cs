// Stand-in for Prism 4's module contract (see Events.cs).
namespace Microsoft.Practices.Prism.Modularity
{
    public interface IModule
    {
        void Initialize();
    }
}
