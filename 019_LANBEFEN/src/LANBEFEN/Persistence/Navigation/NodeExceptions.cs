/*
 * Serializable root of the exception data for one application. It holds an Application reference,
 * a timestamp string and a list of DatagroupExceptions, each of which holds
 * ClassificationNodeExceptions. The constructors differ only in how App is set. Clone copies every
 * level below through the child Clone methods.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using LANBEFEN.Application;

namespace LANBEFEN.Persistence.Navigation
{
    /// <summary>
    /// Structure that holds the exceptions of all data groups within an application.
    /// </summary>
    [Serializable(),
    XmlInclude(typeof(DatagroupExceptions))]
    public class NodeExceptions : ICloneable
    {
        /// <summary>
        /// Null after the parameterless constructor. The clone rebuilds it only when it is set.
        /// </summary>
        public Application.Application App;
        public ArrayList DataGroups;

        void default_initialization()
        {
            App = null;
            DataGroups = new ArrayList();
            timestamp = "";
        }
#region PUBLIC METHODS
        /// <summary>
        /// Set to an empty string both by this initializer and by default_initialization.
        /// </summary>
        public string timestamp = "";

        public NodeExceptions() { default_initialization(); }
        public NodeExceptions(Application.Application app) 
        { 
            default_initialization(); 
            App = app;
        }
        /// <summary>
        /// Creates a new Application from the given name instead of taking an existing instance.
        /// </summary>
        public NodeExceptions(string applicationName)
        {
            default_initialization();
            App = new Application.Application(applicationName);
        }
        /// <summary>
        /// Adds the specified exceptions to the list for this application.
        /// </summary>
        /// <param name="exceptions">List of exceptions to add.</param>
        public void AddDataGroup(DatagroupExceptions exceptions)
        {
            // Null groups are ignored. A DataGroups list nulled from outside is recreated.
            if (exceptions != null)
            {
                if (DataGroups == null) DataGroups = new ArrayList();
                DataGroups.Add(exceptions);
            }
        }
        public void Clear()
        {
            if (DataGroups != null) DataGroups.Clear();
        }
        #endregion
#region ICloneable Members
        /// <summary>
        /// The copy gets the same timestamp and a new Application built from App.name alone, not
        /// the original instance. Each DatagroupExceptions is cloned in depth, so changes to the
        /// copy's groups never reach this object.
        /// </summary>
        public object Clone()
        {
            NodeExceptions newObj = new NodeExceptions();
            newObj.timestamp = timestamp;
            // App can be null
            if (App != null) newObj.App = new Application.Application(App.name);
            if (DataGroups != null) foreach (DatagroupExceptions exceptions in DataGroups) newObj.AddDataGroup((DatagroupExceptions)exceptions.Clone());
            return newObj;
        }
        #endregion

    }//NodeExceptions
}//LANBEFEN.Persistence.Navigation
