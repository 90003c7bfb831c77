using System;
using System.Collections.Generic;

namespace LANBEFEN.Application
{
    /// <summary>
    /// The banks a user has, looked up by id or by name.
    /// </summary>
    [Serializable]
    public class BankList : List<Bank>
    {
        public int count() { return Count; }

        public Bank getBank(string id) { return Find(b => b.id == id); }

        public Bank getBankByName(string name) { return Find(b => b.name == name); }

        /// <summary>
        /// The name of the bank with the id, or null when there is none.
        /// </summary>
        public string getName(string id)
        {
            Bank b = getBank(id);
            return b == null ? null : b.name;
        }
    }
}
