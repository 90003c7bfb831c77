using System.Collections.Generic;
using System.IO;
using System.Linq;
using Browser.Infrastructure;
using DI.Classes;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using LANBEFEN.Persistence.Navigation;
using Microsoft.Practices.Unity;
using Models;
using Models.Classification;
using Xunit;

namespace Magellan.Tests
{
    public class ClassificationTests
    {
        /// <summary>
        /// Joins menu texts in their given order, so each assert also checks the sort order.
        /// </summary>
        private static string Names(IEnumerable<ClassificationItemModel> items)
        {
            return string.Join(", ", items.Select(i => i.MenuText));
        }

        [Fact]
        public void TreesComeFromTheServiceThenFromTheCacheFilesItWrote()
        {
            var cache = PathRetriever.GetCacheFolderPath();
            // Emptying the cache makes the first loads come from the service.
            if (Directory.Exists(cache)) Directory.Delete(cache, true);
            var loader = Browser.Container().Resolve<IClassificationLoaderService>();

            var geography = loader.GetClassificationModel(ClassificationName.Geography).Single();
            Assert.Equal("World", geography.MenuText);
            Assert.Equal("Germany, France, Italy", Names(geography.Children[0].Children));
            // The source tree is sorted by category order, then by name, at every level.
            var sources = loader.GetClassificationModel(ClassificationName.Source).Single();
            Assert.Equal("International organisations, Central banks, Statistics offices", Names(sources.Children));
            Assert.Equal("Bank of Japan, Federal Reserve", Names(sources.Children[1].Children));
            // Frequencies: the weekday and daily codes are one daily entry, highest code first.
            var frequencies = loader.GetClassificationModel(ClassificationName.Frequency).Single();
            Assert.Equal("17 Daily, 6 Monthly, 3 Quarterly, 1 Annual", string.Join(", ", frequencies.Children.Select(c => c.Id + " " + c.MenuText)));
            foreach (var name in new[] { ClassificationName.Concept, ClassificationName.Industry, ClassificationName.Bank, ClassificationName.SeriesType })
                Assert.NotEmpty(loader.GetClassificationModel(name).Single().Children);
            // Seven files, one per tree loaded above: geography, source and frequency plus the
            // four in the loop.
            Assert.Equal(7, Directory.GetFiles(cache).Length);

            // The next start reads the files the login lists: a changed file shows its change.
            var file = Path.Combine(cache, "classification1_20240301120000");
            ClassificationTree tree;
            using (var stream = File.OpenRead(file))
                tree = (ClassificationTree)XmlSerializable.DecompressBody(stream).Body;
            tree.root.Name = "Whole world";
            // The cast relies on CompressBody returning a MemoryStream.
            using (var changed = XmlSerializable.CompressBody(new XmlSerializable { Body = tree }))
                File.WriteAllBytes(file, ((MemoryStream)changed).ToArray());

            // A new container stands for the next start; the changed name can show only if the
            // loader reads the edited file.
            loader = Browser.Container().Resolve<IClassificationLoaderService>();
            Assert.Equal("Whole world", loader.GetClassificationModel(ClassificationName.Geography).Single().MenuText);
        }

        [Fact]
        public void VisibleNodesFollowTheOtherSelections()
        {
            var loader = Browser.Container().Resolve<IClassificationLoaderService>();
            var selections = new SelectionsModel
            {
                Selections = new List<SelectionModel>
                {
                    new SelectionModel { ClassificationId = ClassificationName.Geography, NodeIds = new List<string> { "110" } },
                    new SelectionModel { ClassificationId = ClassificationName.Concept, NodeIds = new List<string> { "311" } }
                }
            };

            // Only node 311 is selected in Concept, yet eight concept nodes come back: the visible
            // set follows the selections rather than equalling them.
            var concepts = loader.CalculateVisibleNodes(selections, ClassificationName.Concept);
            Assert.Equal(ClassificationName.Concept, concepts.ClassificationId);
            Assert.Equal(new[] { "300", "310", "311", "312", "320", "321", "330", "331" }, concepts.NodeIds.OrderBy(i => i));

            // European gross domestic product is quarterly only; Asia's weekday code shows as daily.
            Assert.Equal(new[] { "3" }, loader.CalculateVisibleNodes(selections, ClassificationName.Frequency).NodeIds);
            // Changing geography to 130 and dropping the concept selection widens the frequencies
            // to annual, daily and quarterly.
            selections.Selections[0].NodeIds[0] = "130";
            selections.Selections.RemoveAt(1);
            // The ids are strings, so ordering puts "17" between "1" and "3".
            Assert.Equal(new[] { "1", "17", "3" }, loader.CalculateVisibleNodes(selections, ClassificationName.Frequency).NodeIds.OrderBy(i => i));
        }
    }
}
