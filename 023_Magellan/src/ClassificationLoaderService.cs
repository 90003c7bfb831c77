/*
 * Turns a classification fetched through the cached retriever into a sorted tree of
 * ClassificationItemModel objects for display. It also asks the proxy which nodes of a
 * classification stay visible under the current selections. GetClassificationModel runs a fixed
 * sequence: fetch, clone, wrap as a frequency list when needed, sort, then build models. Trees are
 * converted node by node, recursively; lists become one made-up root with a flat row of children.
 * Frequency node IDs are shown in a virtual form, so visible IDs returned by the server are
 * translated into that form before being handed back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Browser.Infrastructure;
using LANBEFEN.Persistence.Navigation;
using Magellan.Cache;
using Magellan.Proxy;
using Models;
using Models.Classification;
using Navigation = LANBEFEN.Persistence.Navigation;
using Magellan.Sorting;
using System.Collections.ObjectModel;

namespace Magellan
{
    public class ClassificationLoaderService : IClassificationLoaderService
    {
        private readonly ICachedClassificationRetriever _retriever;

        private readonly IMagellanProxy _magellanProxy;

        private readonly IConverter _converter;

        //constructor
        public ClassificationLoaderService(ICachedClassificationRetriever retriever, IMagellanProxy magellanProxy, IConverter converter)
        {
            _retriever = retriever;
            _magellanProxy = magellanProxy;
            _converter = converter;
        }

        public ObservableCollection<ClassificationItemModel> GetClassificationModel(ClassificationName classificationId)
        {
            // The cast keeps the enum's numeric value, so here the two ClassificationName enums
            // must agree by number; Converter.ConvertClassificationName maps by name instead.
            var id = (Navigation.Navigation.ClassificationName) classificationId;
            Navigation.Classification c = GetClassification(id);
            // Sorting works on the clone returned by GetClassification and happens before the
            // models are built, so model order follows the sorted order.
            ClassificationSorter.Sort(c);
            ObservableCollection<ClassificationItemModel> treeModel = BuildModel(c);
            return treeModel;
        }

        private Navigation.Classification GetClassification(Navigation.Navigation.ClassificationName classificationId)
        {
            Classification c = _retriever.DownloadClassification(classificationId);

            Classification cClone;
            // Anything that is not a tree is cast as a list, so a result of another type, or null,
            // throws here.
            if (c is ClassificationTree)
            {
                cClone = (ClassificationTree)((ClassificationTree)c).Clone();
            }
            else
            {
                cClone = (ClassificationList)((ClassificationList)c).Clone();
            }

            // The frequency wrapper takes a list, so a frequency classification that came back as
            // a tree would fail this cast.
            if (ClassificationListFrequency.IsFrequencyClassification(classificationId))
            {
                cClone = new ClassificationListFrequency((ClassificationList) cClone);
            }

            return cClone;
        }

        private static ObservableCollection<ClassificationItemModel> BuildModel(Navigation.Classification c)
        {
            if (c == null) throw new ArgumentNullException("c");
                
            if (c is ClassificationTree)
                return BuildTreeModel(c as ClassificationTree);
            return BuildListModel(c as ClassificationList);
        }

        internal static ObservableCollection<ClassificationItemModel> BuildTreeModel(ClassificationTree classificationTree)
        {
            if (classificationTree == null) throw new ArgumentNullException("classificationTree");

            var result = new ClassificationItemModel();
            ConvertNodeToModelRecursive(ref result, classificationTree.root);
            return new ObservableCollection<ClassificationItemModel> { result };
        }

        private static ObservableCollection<ClassificationItemModel> BuildListModel(ClassificationList classificationList)
        {
            if (classificationList == null) throw new ArgumentNullException("classificationList");

            // A list has no root node of its own, so a root with Id "00" and the list's name is
            // made up and every item hangs directly under it; a null list gives that root with no
            // children.
            ClassificationItemModel root = new ClassificationItemModel() { Id = "00", MenuText = classificationList.name };
            if (classificationList.list != null)
            {
                foreach (ClassificationItemModel i in from ClassificationListItem li in classificationList.list
                            select new ClassificationItemModel() {Id = li.ID, MenuText = li.Name, IsVisible = li.visible})
                {
                    root.Add(i);
                }
            }

            return new ObservableCollection<ClassificationItemModel> { root };
        }

        /// <summary>
        /// Fills model from node, then builds one child model per child node, depth first, so
        /// recursion depth equals tree depth; each child must be a ClassificationNode or the cast
        /// throws.
        /// </summary>
        private static void ConvertNodeToModelRecursive(ref ClassificationItemModel model, ClassificationNode node)
        {
            if (model == null) throw new ArgumentNullException("model");
            if (node == null) throw new ArgumentNullException("node");

            FillModelFromCategoryNode(ref model, node);

            //if no children then don't enumerate them
            //recursively process all elements
            if (node.children == null) return;
            foreach (object child in node.children)
            {
                var modelChild = new ClassificationItemModel();
                ConvertNodeToModelRecursive(ref modelChild, (ClassificationNode) child);
                
                model.Add(modelChild);
            }
        }

        private static void FillModelFromCategoryNode(ref ClassificationItemModel model, INode classificationNode)
        {
            if (model == null) throw new ArgumentNullException("model");
            if (classificationNode == null) throw new ArgumentNullException("classificationNode");

            model.Id = classificationNode.ID;
            model.MenuText = classificationNode.Name;
            model.IsVisible = classificationNode.visible;
        }


        public SelectionModel CalculateVisibleNodes(SelectionsModel selections, ClassificationName target)
        {
            Navigation.Navigation navigation = _converter.ConvertSelectionsModelToNavigation(selections);
            string[] visibleNodeIds = _magellanProxy.GetVisibleNodes(navigation, (ulong) target);

            // The server answers in its own frequency codes; these are mapped to the virtual codes
            // used by the frequency list, the inverse of what Converter does to outgoing
            // selections.
            if (target == ClassificationName.Frequency)
                visibleNodeIds = ClassificationListFrequency.FreqCodeToVirtualCode(visibleNodeIds);

            var visibleNodesModel = new SelectionModel();
            {
                visibleNodesModel.ClassificationId = target;
                // The list copies the returned IDs; a null array from the proxy makes the List
                // constructor throw.
                visibleNodesModel.NodeIds = new List<string>(visibleNodeIds);    
            }
            return visibleNodesModel;
        }
    }
}
