using System;
using System.Xml.Serialization;
using System.Collections.Generic;


namespace MisaTro.DataInsight.LocalStorage
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ObjectAttributeValue : System.ICloneable
    {

        #region Private Members
        private string m_valueStr;

        private long m_valueInt;

        private System.DateTime m_valueDate;

        private double m_valueReal;

        #endregion


        #region Public Properties
        /// <remarks/>
        public string valueStr
        {
            get
            {
                return this.m_valueStr;
            }
            set
            {
                this.m_valueStr = value;
            }
        }

        /// <remarks/>
        public long valueInt
        {
            get
            {
                return this.m_valueInt;
            }
            set
            {
                this.m_valueInt = value;
            }
        }

        /// <remarks/>
        public System.DateTime valueDate
        {
            get
            {
                return this.m_valueDate;
            }
            set
            {
                this.m_valueDate = value;
            }
        }

        /// <remarks/>
        public double valueReal
        {
            get
            {
                return this.m_valueReal;
            }
            set
            {
                this.m_valueReal = value;
            }
        }
        #endregion


        #region Public Methods

        public ObjectAttributeValue()
        {
            this.m_valueStr = null;
            this.m_valueInt = int.MinValue;
            this.m_valueDate = DateTime.MinValue;
            this.m_valueReal = double.NaN;
        }

        public object Clone()
        {
            return (ObjectAttributeValue)this.MemberwiseClone();
        }

        #endregion

    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class LSAttribute : System.ICloneable
    {

        #region Private Members
        private LANBEFEN.Application.UserProfile.SeriesAttributesCodes m_attributeName;

        private AttributeDatatypes m_attributeDatatype;

        private LSDictionary m_dictionary;

        private List<ObjectAttributeValue> m_valueList;

        #endregion


        #region Public Properties
        /// <remarks/>
        public LANBEFEN.Application.UserProfile.SeriesAttributesCodes attributeName
        {
            get
            {
                return this.m_attributeName;
            }
            set
            {
                this.m_attributeName = value;
            }
        }

        /// <remarks/>
        public AttributeDatatypes attributeDatatype
        {
            get
            {
                return this.m_attributeDatatype;
            }
            set
            {
                this.m_attributeDatatype = value;
            }
        }

        /// <remarks/>
        public LSDictionary dictionary
        {
            get
            {
                return this.m_dictionary;
            }
            set
            {
                this.m_dictionary = value;
            }
        }

        /// <remarks/>
        public List<ObjectAttributeValue> valueList
        {
            get
            {
                return this.m_valueList;
            }
            set
            {
                this.m_valueList = value;
            }
        }

        #endregion


        #region Public Methods

        public LSAttribute()
        {
            this.m_valueList = new List<ObjectAttributeValue>();
        }

        public object Clone()
        {
            LSAttribute ret = (LSAttribute)this.MemberwiseClone();
            ret.m_valueList = new List<ObjectAttributeValue>();
            foreach (ObjectAttributeValue obj in m_valueList)
            {
                ret.m_valueList.Add((ObjectAttributeValue)obj.Clone());
            }
            return ret;
        }

        #endregion

    }
}
