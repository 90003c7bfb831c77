/*
 * States whether a favorite's target exists, exists without access, or is missing.
 */
using LANBEFEN.BaseClasses;

namespace LANBEFEN.Persistence.Navigation {
    public enum FavoritesObjectStatus
    {
        Unspecified,        
        Exists,
        ExistsNoAccess,
        DoesNotExist
    }
}
