using System;
using System.Xml.Serialization;
using System.Collections;
using System.Collections.Generic;

namespace ZALVINOR.PressReleaseTables
{
   /// <summary>
   /// One footnote text with its integer id. The parameterless constructor lets XmlSerializer
   /// rebuild instances.
   /// </summary>
   [Serializable()]
   public class FootnoteDictionaryItem
   {
      public string text;
      public int id;

      public FootnoteDictionaryItem(string text, int id)
      {
         this.text = text;
         this.id = id;
      }

      public FootnoteDictionaryItem()
      {
      }
   }

   /// <summary>
   /// Links one label id to one footnote id. A label may appear in many associations, one per
   /// footnote.
   /// </summary>
   [Serializable()]
   public class LabelFootnoteAssociation
   {
      public int label_id;
      public int footnote_id;

      public LabelFootnoteAssociation(int label_id, int footnote_id)
      {
         this.label_id = label_id;
         this.footnote_id = footnote_id;
      }

      public LabelFootnoteAssociation()
      {
      }
   }

   /// <summary>
   /// Footnotes for one table version. The untyped lists hold only FootnoteDictionaryItem and
   /// LabelFootnoteAssociation, which the XmlInclude attributes let XmlSerializer write and read
   /// back.
   /// </summary>
   [Serializable()]
   [XmlInclude(typeof(FootnoteDictionaryItem))]
   [XmlInclude(typeof(LabelFootnoteAssociation))]
   public class FootnoteData
   {
      private string m_TableFootnote;
      private ArrayList m_FootnoteDictionary;
      private ArrayList m_LabelFootnotes;

      private void default_initialization()
      {
         m_TableFootnote = null;
         m_FootnoteDictionary = new ArrayList();
         m_LabelFootnotes = new ArrayList();
      }

      public FootnoteData()
      {
         default_initialization();
      }

      /// <summary>
      /// Sets/gets the table-level footnote for this table version.
      /// </summary>
      public string TableFootnote
      {
         get { return m_TableFootnote; }
         set { m_TableFootnote = value; }
      }

      /// <summary>
      /// Sets/gets the dictionary of footnote text indexed by integers.
      /// </summary>
      public ArrayList FootnoteDictionary
      {
         get { return m_FootnoteDictionary; }
         set { m_FootnoteDictionary = value; }
      }

      /// <summary>
      /// Sets/gets the dictionary of footnote text indexed by integers (WCF version).
      /// </summary>
      [XmlIgnore()]
      public List<FootnoteDictionaryItem> _wcf_FootnoteDictionary
      {
         get
         {
            // Returns a new list on every read, so adding to or removing from it leaves this
            // object unchanged; the items themselves are shared.
            List<FootnoteDictionaryItem> list_of_items = new List<FootnoteDictionaryItem>();
            foreach (FootnoteDictionaryItem item in m_FootnoteDictionary)
            {
               list_of_items.Add(item);
            }
            return list_of_items;
         }
         set
         {
            // Replaces the list rather than filling the old one, so callers holding the previous
            // ArrayList keep their contents. A null value throws.
            m_FootnoteDictionary = new ArrayList();
            foreach (FootnoteDictionaryItem item in value)
            {
               m_FootnoteDictionary.Add(item);
            }
         }
      }

      /// <summary>
      /// Sets/gets the array of label-to-footnote references.
      /// </summary>
      public ArrayList LabelFootnotes
      {
         get { return m_LabelFootnotes; }
         set { m_LabelFootnotes = value; }
      }

      /// <summary>
      /// Sets/gets the array of label-to-footnote references (WCF version).
      /// </summary>
      [XmlIgnore()]
      public List<LabelFootnoteAssociation> _wcf_LabelFootnotes
      {
         get
         {
            // Same copy-on-read rule as the dictionary list: changing the returned list changes
            // nothing here.
            List<LabelFootnoteAssociation> list_of_items = new List<LabelFootnoteAssociation>();
            foreach (LabelFootnoteAssociation item in m_LabelFootnotes)
            {
               list_of_items.Add(item);
            }
            return list_of_items;
         }
         set
         {
            m_LabelFootnotes = new ArrayList();
            foreach (LabelFootnoteAssociation item in value)
            {
               m_LabelFootnotes.Add(item);
            }
         }
      }

      /// <summary>
      /// Clear out contents - used as reset when setting/resetting/changing table versions.
      /// </summary>
      public void clear()
      {
         // Clears the existing lists in place, so any reference obtained earlier from
         // FootnoteDictionary or LabelFootnotes also appears empty afterwards.
         TableFootnote = null;
         FootnoteDictionary.Clear();
         LabelFootnotes.Clear();
      }

      /// <summary>
      /// Adds a footnote text item to the dictionary.
      /// </summary>
      /// <param name="text">The text of the footnote.</param>
      /// <param name="id">The id associated with the footnote.</param>
      /// <returns>The new size of the footnote dictionary</returns>
      public int addDictionaryItem(string text, int id)
      {
         // Duplicate ids are not checked; getFootnoteText returns the first match, so a later item
         // with the same id is never found.
         FootnoteDictionary.Add(new FootnoteDictionaryItem(text, id));
         return FootnoteDictionary.Count;
      }

      /// <summary>
      /// Adds a footnote-label reference.
      /// </summary>
      /// <returns>The new size of the footnote-label association dictionary</returns>
      public int addLabelAssociation(int label_id, int footnote_id)
      {
         // Duplicate pairs are kept, so getFootnoteIds would return the same footnote id twice.
         LabelFootnotes.Add(new LabelFootnoteAssociation(label_id, footnote_id));
         return LabelFootnotes.Count;
      }

      /// <summary>
      /// Retrieves footnote text given the footnote id.
      /// </summary>
      /// <param name="id">The id of the target footnote.</param>
      /// <returns>The text of the footnote, or null if not found.</returns>
      public string getFootnoteText(int id)
      {
         // Linear scan; with ids 3, 7, 7 in the list, a lookup for 7 returns the text of the first
         // 7.
         string footnote_text = null;
         foreach (FootnoteDictionaryItem item in FootnoteDictionary)
         {
            if (item.id == id)
            {
               footnote_text = item.text;
               break;
            }
         }
         return footnote_text;
      }

      /// <summary>
      /// Retrieves footnote ids given the label id.
      /// </summary>
      /// <param name="label_id">The id of the target label.</param>
      /// <returns>The ids of the footnotes, or an empty list if none are found.</returns>
      public ArrayList getFootnoteIds(int label_id)
      {
         // Keeps insertion order; a label with no associations gives an empty list, never null.
         ArrayList footnote_ids = new ArrayList();
         foreach (LabelFootnoteAssociation item in LabelFootnotes)
         {
            if (item.label_id == label_id)
            {
               footnote_ids.Add(item.footnote_id);
            }
         }
         return footnote_ids;
      }
   }
}
