using System.ComponentModel;

namespace Browser.Infrastructure
{
	/// <summary>
	/// Base of the screens' view models: joins the view and its view model both ways and raises
	/// property changes for the bindings.
	/// </summary>
	public abstract class ViewModelBase : IViewModel, INotifyPropertyChanged
	{
		protected ViewModelBase(IView view)
		{
			View = view;
			view.ViewModel = this;
		}

		public IView View { get; set; }

		public event PropertyChangedEventHandler PropertyChanged;

		protected void OnPropertyChanged(string propertyName)
		{
			var handler = PropertyChanged;
			if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
		}
	}
}
