/*
 * Wraps a tree of FootnoteNode objects under a name and id, and finds nodes by id. The search is a
 * recursive depth-first walk through each node's ChildNodes, which visits children in their
 * SortedList key order.
 */
using System;

namespace ZALVINOR.PressReleaseTables
{
   [Serializable()]
   public class FootnotesTree
   {
      private string m_Name;
      private int m_Id;
      private FootnoteNode m_Root;

      private void default_initialization()
      {
         m_Name = null;
         m_Id = 0;
         m_Root = null;
      }

      public FootnotesTree()
      {
         default_initialization();
      }

      public FootnotesTree(string name, int id, FootnoteNode root)
      {
         default_initialization();
         Name = name;
         Id = id;
         Root = root;
      }

      public FootnotesTree(FootnoteNode root)
      {
         default_initialization();
         Root = root;
      }

      public string Name
      {
         get { return m_Name; }
         set { m_Name = value; }
      }

      public int Id
      {
         get { return m_Id; }
         set { m_Id = value; }
      }

      public FootnoteNode Root
      {
         get { return m_Root; }
         set { m_Root = value; }
      }

      /// <summary>
      /// Searches only the descendants of node; node itself is never compared. Once a match is
      /// found in a subtree, rs is no longer null, so the remaining siblings are skipped and the
      /// match is passed back up. The result is null when nothing matches or when node has no
      /// ChildNodes.
      /// </summary>
      private FootnoteNode __find(FootnoteNode node, int id)
      {
         FootnoteNode rs = null;
         if (node != null && node.ChildNodes != null)
         {
            foreach (FootnoteNode child in node.ChildNodes.Values)
            {
               if (rs == null)
               {
                  if (child.Id == id)
                  {
                     rs = child;
                     break;
                  }
                  else
                  {
                     rs = __find(child, id);
                  }
               }
            }
         }
         return rs;
      }

      /// <summary>
      /// The search starts below Root, so an id that matches only Root gives null. A null Root also
      /// gives null.
      /// </summary>
      public FootnoteNode find(int id)
      {
         FootnoteNode result = null;
         if (Root != null)
         {
            result = __find(Root, id);
         }
         return result;
      }
   }
}
