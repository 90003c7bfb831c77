using System;

namespace LANBEFEN.Application
{
    /// <summary>
    /// The client application a user works in, by name.
    /// </summary>
    [Serializable]
    public class Application
    {
        public enum Applications
        {
            Unknown
        }

        public string name;

        public Application() { name = Applications.Unknown.ToString(); }

        public Application(Applications application) { name = application.ToString(); }

        public Application(string name) { this.name = name; }
    }
}
