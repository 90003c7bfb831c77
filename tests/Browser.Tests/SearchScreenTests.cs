/*
 * Checks two screen-independent pieces of the keyword search. The first is SelectionsCollector,
 * which turns a ticked classification tree into a named summary. The second is the set of Unity
 * registrations that send ISearchService.Count to the registered IMagellanSearchService. The first
 * test registers TreeHelper as a single shared instance and points the global ServiceLocator at
 * the container before ticking any node. The second test initializes ServicesModule against a
 * container that already holds a fake search service.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Browser.Infrastructure;
using keyword_search_new.Selections;
using Microsoft.Practices.ServiceLocation;
using Microsoft.Practices.Unity;
using Models;
using Models.Classification;
using Services;
using Xunit;

namespace Browser.Tests
{
    /// <summary>
    /// The WPF-free parts of the keyword search screen: what the selection summary is built from,
    /// and where its live count goes.
    /// </summary>
    public class SearchScreenTests
    {
        /// <summary>
        /// Builds a tree node whose MenuText and Id both equal the given name, so assertions can
        /// compare plain names; children are attached through the node's Add in the order given.
        /// </summary>
        private static ClassificationItemModel Node(string name, params ClassificationItemModel[] children)
        {
            var node = new ClassificationItemModel { MenuText = name, Id = name };
            foreach (var child in children)
                node.Add(child);
            return node;
        }

        [Fact]
        public void SelectionsAreCollectedPerBranchLeavingOutHiddenAndUntickedNodes()
        {
            var container = new UnityContainer();
            container.RegisterType<ITreeHelper, TreeHelper>(new ContainerControlledLifetimeManager());
            ServiceLocator.SetLocatorProvider(() => new UnityServiceLocator(container));
            var helper = container.Resolve<ITreeHelper>();

            var japan = Node("Japan");
            var europe = Node("Europe", Node("Germany"), Node("France"));
            var asia = Node("Asia", japan, Node("China"));
            var america = Node("America", Node("Canada"));
            var world = new ObservableCollection<ClassificationItemModel> { europe, asia, america, Node("Africa") };
            var collector = new SelectionsCollector();

            // Nothing is ticked yet, so the collector returns null rather than an empty summary.
            Assert.Null(collector.CollectSelections(world, "Geography"));

            // Europe and America are ticked with all their descendants, Japan is ticked on its
            // own, and Asia is only marked as partly ticked, so Asia must appear with just Japan
            // under it.
            helper.SetIsCheckedRecursive(new[] { europe, america }, true);
            japan.IsCheckedWithoutParentUpdating = true;
            asia.DescendantsChecked = ClassificationItemModel.EDescendantsChecked.Some;
            // Hiding America leaves it out of the summary even though its nodes stay ticked;
            // Africa is unticked and is left out too.
            america.IsVisible = false;

            var selected = collector.CollectSelections(world, "Geography");

            Assert.Equal("Geography", selected.Name);
            Assert.Equal(new[] { "Europe", "Asia" }, selected.Children.Select(n => n.Name));
            // A fully ticked branch is summarized by its flag alone, with no child entries listed
            // under it.
            Assert.True(selected.Children[0].AllChildrenSelected);
            Assert.False(selected.Children[0].HasChildren);
            Assert.False(selected.Children[1].AllChildrenSelected);
            Assert.Equal(new[] { "Japan" }, selected.Children[1].Children.Select(n => n.Name));
            // The helper counts over the whole collection, the hidden branch included, and the
            // expected total is 4.
            Assert.Equal(4, helper.CountCheckedNodesRecursively(world));
        }

        [Fact]
        public void TheServicesModulesSearchServiceCountsOnTheMagellanService()
        {
            var container = new UnityContainer();
            // The fake answers every count with 42 and records the keyword and selections it
            // receives, so the test can check that the call passes straight through.
            var magellan = new MagellanSearchFake { CountAnswer = 42 };
            container.RegisterInstance<IMagellanSearchService>(magellan);
            // The fake is registered before the module is initialized, so the ISearchService the
            // module sets up can be built on that instance.
            new ServicesModule(container).Initialize();
            var selections = new SelectionsModel { Selections = new List<SelectionModel>() };

            var count = container.Resolve<ISearchService>().Count("gdp", selections);

            Assert.Equal(42UL, count);
            Assert.Equal("gdp", magellan.CountedKeyword);
            Assert.Same(selections, magellan.CountedSelections);
            // Two resolutions returning the same object show that ISearchService is registered as
            // one shared instance.
            Assert.Same(container.Resolve<ISearchService>(), container.Resolve<ISearchService>());
        }
    }
}
