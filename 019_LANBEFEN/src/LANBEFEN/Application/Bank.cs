using System;

namespace LANBEFEN.Application
{
    /// <summary>
    /// A data bank the user may see; source() tells which family of banks it belongs to.
    /// </summary>
    [Serializable]
    public class Bank
    {
        public string id;
        public string name;
        public string name2;
        public string description;
        public string shortdescription;
        public bool visible;
        public bool ppv;

        public Bank() { }

        public Bank(string name) { this.name = name; }

        public virtual string source() { return ""; }
    }
}
