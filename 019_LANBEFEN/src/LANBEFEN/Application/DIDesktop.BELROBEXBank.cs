namespace LANBEFEN.Application
{
    using System;
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.ComponentModel;


    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.832")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class BELROBEXBank : Bank, ICloneable
    {
        private void default_initialization()
        {

        }


        public BELROBEXBank(): 
            base()
        {
            default_initialization();
        }

        public BELROBEXBank(string name)
            : base(name)
        {
            default_initialization();
        }

        public override string source()
        {
            return "BELROBEX";
        }

        public object Clone()
        {
            BELROBEXBank ret = new BELROBEXBank();
            ret.description = this.description;
            ret.id = this.id;
            ret.name = this.name;
            ret.shortdescription = this.shortdescription;
            ret.visible = this.visible;
            ret.name2 = this.name2;
            return ret;
        }
    }
}
