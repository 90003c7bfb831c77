using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace ZALVINOR.PressReleaseTables
{
   /// <summary>
   /// One label in a footnote tree. Children are keyed in a SortedList, so they enumerate in
   /// ascending key order.
   /// </summary>
   [Serializable()]
   public class FootnoteNode
   {
      private int m_Id;
      private string m_Text;
      private bool m_HasFootnotes;
      private SortedList m_ChildNodes;
      private ArrayList m_Footnotes;

      private void default_initialization()
      {
         m_Id = 0;
         m_Text = null;
         m_HasFootnotes = false;
         // SortedList throws on a duplicate key or on keys of different types, so every child key
         // must be unique and of one type.
         m_ChildNodes = new SortedList();
         m_Footnotes = new ArrayList();
      }

      public FootnoteNode()
      {
         default_initialization();
      }

      public FootnoteNode(int id, string text, bool hasFootnotes)
      {
         default_initialization();
         Id = id;
         Text = text;
         HasFootnotes = hasFootnotes;
      }

      /// <summary>
      /// This is the label's id.
      /// </summary>
      public int Id
      {
         get { return m_Id; }
         set { m_Id = value; }
      }

      /// <summary>
      /// This is the text of the label.
      /// </summary>
      public string Text
      {
         get { return m_Text; }
         set { m_Text = value; }
      }

      /// <summary>
      /// Does this label have footnotes?
      /// </summary>
      public bool HasFootnotes
      {
         get { return m_HasFootnotes; }
         set { m_HasFootnotes = value; }
      }

      /// <summary>
      /// These are the child labels.
      /// </summary>
      public SortedList ChildNodes
      {
         get { return m_ChildNodes; }
         set { m_ChildNodes = value; }
      }

      /// <summary>
      /// (WCF version) These are the child labels.
      /// </summary>
      [XmlIgnore()]
      public Dictionary<int, FootnoteNode> _wcf_ChildNodes
      {
         get
         {
            Dictionary<int, FootnoteNode> result = new Dictionary<int, FootnoteNode>();
            // A Dictionary does not keep sort order, so the WCF copy can list children in another
            // order. The cast to int throws if any key is not an int.
            foreach (int key in m_ChildNodes.Keys)
            {
               result.Add(key, (FootnoteNode)m_ChildNodes[key]);
            }
            return result;
         }
         set
         {
            // Rebuilding into a SortedList restores ascending key order after transport.
            m_ChildNodes = new SortedList();
            foreach (int key in value.Keys)
            {
               m_ChildNodes.Add(key, value[key]);
            }
         }
      }

      /// <summary>
      /// These are the footnotes to be displayed along with this label.
      /// </summary>
      public ArrayList Footnotes
      {
         get { return m_Footnotes; }
         set { m_Footnotes = value; }
      }

      /// <summary>
      /// (WCF version) These are the footnotes to be displayed along with this label.
      /// </summary>
      [XmlIgnore()]
      public FootnoteDictionaryItem[] _wcf_Footnotes
      {
         get
         {
            // Throws InvalidCastException if the list holds anything other than
            // FootnoteDictionaryItem.
            return (FootnoteDictionaryItem[])(m_Footnotes.ToArray(typeof(FootnoteDictionaryItem)));
         }
         set
         {
            m_Footnotes = new ArrayList();
            foreach (FootnoteDictionaryItem item in value)
            {
               m_Footnotes.Add(item);
            }
         }
      }
   }
}
