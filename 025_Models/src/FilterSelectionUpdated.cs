/*
 * Prism event that carries which classification's filter selection changed.
 */
using Microsoft.Practices.Prism.Events;
using Models.Classification;

namespace Models
{
    public class FilterSelectionUpdated : CompositePresentationEvent<ClassificationName>
    {
    }
}
