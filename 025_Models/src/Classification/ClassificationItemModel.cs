/*
 * Models one node of a checkable classification tree for WPF binding. Setting IsChecked stores the
 * value and then takes one of two paths. With Ctrl held, it only recomputes the DescendantsChecked
 * markers of this node and its ancestors. Otherwise it pushes the value to every descendant on a
 * BackgroundWorker through the located ITreeHelper, then recomputes markers up to the root.
 * IsCheckedWithoutParentUpdating is the raw setter that walk uses, so no further work starts per
 * node. Parent links exist only for nodes attached through Add, and BackupChildren and
 * RestoreChildren move Children to and from Children_Hidden.
 */
using Microsoft.Practices.ServiceLocation;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace Models.Classification
{
    public class ClassificationItemModel : INotifyPropertyChanged
    {
        public string MenuText { get; set; }
        public string Id { get; set; }
        
        /// <summary>
        /// Resolved once in the constructor; it performs the downward walk when IsChecked is set
        /// without Ctrl.
        /// </summary>
        private readonly ITreeHelper _treeHelper;

        public bool IsChecked
        {
            get { return _isChecked; }
            set
            {
                // An unchanged value returns at once, so no worker starts and no marker is
                // recomputed.
                if (value == _isChecked) return;
                // Stores the value and raises IsChecked before any tree work, so bound views
                // update immediately.
                IsCheckedWithoutParentUpdating = value;

                // With Ctrl held, the children keep their own check states and only
                // DescendantsChecked is recomputed here and upward.
                if (Keyboard.Modifiers == ModifierKeys.Control)
                {
                    lock (TreeLock)
                    {
                        // Example: unchecking a node whose visible child is checked first sets its
                        // marker to None, then CheckDescendants turns it back to Some.
                        if (!value) CheckDescendants();
                        if (Parent != null) Parent.CheckDescendantsRecursive();
                    }
                    return;
                }

                using (var bgWorker = new BackgroundWorker())
                {
                    // The worker reads _isChecked when it runs rather than the value passed in, so
                    // it applies whatever state the node holds by then.
                    bgWorker.DoWork += (s, e) =>
                    {
                        // One walk at a time, so the workers of quick clicks do not interleave.
                        lock (TreeLock)
                        {
                            _treeHelper.SetIsCheckedRecursive(Children,_isChecked);
                            CheckDescendantsRecursive();
                        }
                    };

                    // Raised after the walk, so listeners bound to IsCheckedWithoutParentUpdating
                    // refresh once the whole subtree has changed.
                    bgWorker.RunWorkerCompleted += (s, e) => OnPropertyChanged("IsCheckedWithoutParentUpdating");
                    
                    bgWorker.RunWorkerAsync();
                }
            }
        }

        public bool IsCheckedWithoutParentUpdating
        {
            get { return _isChecked; }
            set
            {
                // This runs before the equality guard, so even a repeated value resets the marker.
                // Checking a node that has children marks Some and anything else marks None, until
                // CheckDescendants recomputes it.
                DescendantsChecked = value && HasChildren
                    ? EDescendantsChecked.Some
                    : EDescendantsChecked.None;
                if (value == _isChecked) return;
                _isChecked = value;
                OnPropertyChanged("IsChecked");
            }
        }

        /// <summary>
        /// Recomputes this node's marker, then each ancestor's in turn up to the root; a node
        /// without a Parent ends the climb.
        /// </summary>
        private void CheckDescendantsRecursive()
        {
            CheckDescendants();
            if (Parent != null) Parent.CheckDescendantsRecursive();
        }

        /// <summary>
        /// Marks Some when any child that is not Collapsed is checked or itself marks Some.
        /// Branches moved to Children_Hidden leave Children null and so give None.
        /// </summary>
        private void CheckDescendants()
        {
            if (Children!= null && Children.Any(
                cim=>(cim.IsChecked || cim.DescendantsChecked == EDescendantsChecked.Some) && (cim.Visibility != Visibility.Collapsed)))
            {
                DescendantsChecked = EDescendantsChecked.Some;
                
            }
            else
            {
                DescendantsChecked = EDescendantsChecked.None;
            }
        }

        /// <summary>
        /// Some is 0, the enum default, so a new node would read Some if the constructor did not
        /// set None.
        /// </summary>
        public enum EDescendantsChecked
        {
            Some =0, None
        }

        public EDescendantsChecked DescendantsChecked
        {
            get { return _descendantsChecked; }
            set
            {
                if (value == _descendantsChecked) return;
                _descendantsChecked = value;
                OnPropertyChanged("DescendantsChecked");
            }
        }


        public Visibility Visibility
        {
            get { return _visibility; }
            set
            {
                if (value == _visibility) return;
                _visibility = value;
                OnPropertyChanged("Visibility");
            }
        }

        /// <summary>
        /// Write-only: true maps to Visible and false to Collapsed, never to Hidden.
        /// </summary>
        public bool IsVisible
        {
            set
            {
                Visibility = value ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Set only by Add; nodes placed in Children any other way have no parent and do not update
        /// ancestors.
        /// </summary>
        private ClassificationItemModel Parent { get; set; }

        public ObservableCollection<ClassificationItemModel> Children
        {
            get
            {
                return _children;
            }

            set
            {
                if (value == _children) return;
                _children = value;
                OnPropertyChanged("Children");
            }
        }

        // after hiding some children, they will be backed up here
        public ObservableCollection<ClassificationItemModel> Children_Hidden { get; set; }

        /// <summary>
        /// Static, so checking walks in every tree of this type run one at a time.
        /// </summary>
        private static readonly object TreeLock = new object();
        private bool _isChecked;
        private EDescendantsChecked _descendantsChecked;
        private Visibility _visibility;
        private ObservableCollection<ClassificationItemModel> _children;

        public ClassificationItemModel()
        {
            // ServiceLocator.Current must be configured before the first node is built.
            _treeHelper = ServiceLocator.Current.GetInstance<ITreeHelper>();
            Children = new ObservableCollection<ClassificationItemModel>();

            Visibility = Visibility.Visible;
            DescendantsChecked = EDescendantsChecked.None;
        }

        public void Add(ClassificationItemModel model)
        {
            // Children can be null after BackupChildren, so it is recreated before adding.
            if (Children == null) Children = new ObservableCollection<ClassificationItemModel>();
            model.Parent = this;
            Children.Add(model);
        }

        #region INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyname)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyname));
            }
        }

        #endregion

        internal void RestoreChildren()
        {
            // Only a non-empty backup is restored; afterwards Children_Hidden is null, so a second
            // call does nothing.
            if (Children_Hidden != null && Children_Hidden.Count > 0)
            {
                this.Children = Children_Hidden;
                Children_Hidden = null;
            }
        }

        internal void BackupChildren()
        {
            // Null or empty Children leave Children_Hidden untouched; otherwise the branch moves
            // there and Children becomes null.
            if (!HasChildren) return;
            Children_Hidden = Children;
            Children = null;
        }
        
        public bool HasChildren
        {
            get
            {
                return Children != null && Children.Count > 0;
            }
        }
    }
}
