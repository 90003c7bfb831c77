/*
 * Contract for loading a classification as a bindable collection and computing a selection model
 * for a target classification from the current selections.
 */
using System.Collections.ObjectModel;
using Models;
using Models.Classification;

namespace Browser.Infrastructure
{
	public interface IClassificationLoaderService
	{
		ObservableCollection<ClassificationItemModel> GetClassificationModel( ClassificationName classificationId );
		SelectionModel CalculateVisibleNodes(SelectionsModel selections, ClassificationName target);
	}
}
