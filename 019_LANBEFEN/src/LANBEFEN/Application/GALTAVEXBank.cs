using System;

namespace LANBEFEN.Application
{
    /// <summary>
    /// A bank of the GALTAVEX family, the counterpart of BELROBEXBank.
    /// </summary>
    [Serializable]
    public class GALTAVEXBank : Bank
    {
        public GALTAVEXBank() : base() { }

        public GALTAVEXBank(string name) : base(name) { }

        public override string source() { return "GALTAVEX"; }
    }
}
