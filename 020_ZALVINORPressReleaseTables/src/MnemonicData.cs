/*
 * Stores label-id-to-mnemonic pairs in an ArrayList; Table keeps one MnemonicData per
 * VersionFrequency key. add appends pairs and getMnemonic finds them by linear search. The _wcf_
 * property copies the list to and from a typed List.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Xml.Serialization;

namespace ZALVINOR.PressReleaseTables
{
   [Serializable()]
   public class LabelMnemonicAssociation
   {
      public int label_id;
      public string mnemonic;

      public LabelMnemonicAssociation()
      {
      }

      public LabelMnemonicAssociation(int label_id, string mnemonic)
      {
         this.label_id = label_id;
         this.mnemonic = mnemonic;
      }
   }

   [Serializable()]
   public class MnemonicData
   {
      private ArrayList m_LabelMnemonics;

      private void default_initialization()
      {
         m_LabelMnemonics = new ArrayList();
      }

      public MnemonicData()
      {
         default_initialization();
      }

      /// <summary>
      /// Empties the existing list in place, so a reference obtained earlier from LabelMnemonics is
      /// emptied too.
      /// </summary>
      public void clear()
      {
         LabelMnemonics.Clear();
      }


      /// <summary>
      /// Sets/gets the array of label-to-mnemonic associations.
      /// </summary>
      public ArrayList LabelMnemonics
      {
         get { return m_LabelMnemonics; }
         set { m_LabelMnemonics = value; }
      }

      /// <summary>
      /// Sets/gets the array of label-to-mnemonic associations (WCF version).
      /// </summary>
      [XmlIgnore()]
      public List<LabelMnemonicAssociation> _wcf_LabelMnemonics
      {
         // Builds a new List on each read. Adding to it leaves m_LabelMnemonics unchanged,
         // although the association objects are shared. Any element of another type makes the cast
         // throw InvalidCastException.
         get
         {
            List<LabelMnemonicAssociation> list_of_items = new List<LabelMnemonicAssociation>();
            foreach (LabelMnemonicAssociation item in m_LabelMnemonics)
            {
               list_of_items.Add(item);
            }
            return list_of_items;
         }
         set
         {
            // Replaces the ArrayList instead of clearing it, so lists handed out earlier keep
            // their old contents.
            m_LabelMnemonics = new ArrayList();
            foreach (LabelMnemonicAssociation item in value)
            {
               m_LabelMnemonics.Add(item);
            }
         }
      }


      /// <summary>
      /// Adds a label to mnemonic reference.
      /// </summary>
      /// <returns>Key size</returns>
      public int add(int label_id, string mnemonic)
      {
         // Duplicates are not checked. A second pair for the same label id is appended, and
         // getMnemonic keeps returning the first one.
         LabelMnemonics.Add(new LabelMnemonicAssociation(label_id, mnemonic));
         return LabelMnemonics.Count;
      }

      /// <summary>
      /// Retrieve the mnemonic tied to a given label id.
      /// </summary>
      /// <returns>Mnemonic if found, null if not</returns>
      public string getMnemonic(int label_id)
      {
         string mnemonic = null;
         foreach (LabelMnemonicAssociation assoc in LabelMnemonics)
         {
            if (assoc.label_id.Equals(label_id))
            {
               mnemonic = assoc.mnemonic;
               break;
            }
         }
         return mnemonic;
      }
   }
}
