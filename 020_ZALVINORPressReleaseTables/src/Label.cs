/*
 * Describes a table row label: its text, id, indent level, font styling and placeholder flag.
 * ResolvedMnemonic is a small record that pairs a mnemonic with a resolved flag and status text.
 */
using System;

namespace ZALVINOR.PressReleaseTables
{
   [Serializable()]
   public class Label
   {
      private string m_Text;
      private int m_Id;
      private int m_IndentLevel;
      private bool m_Bold;
      private bool m_Underline;
      private bool m_Italic;
      /// <summary>
      /// Both this initializer and default_initialization set the size to 8, so every constructor
      /// starts at 8.
      /// </summary>
      private int m_FontSize = 8;
      private bool m_PlaceHolder;

      private void default_initialization()
      {
         m_Text = null;
         m_Id = 0;
         m_IndentLevel = 0;
         m_Bold = false;
         m_Underline = false;
         m_Italic = false;
         m_FontSize = 8;
         m_PlaceHolder = false;
      }

      public Label()
      {
         default_initialization();
      }

      /// <summary>
      /// Only text, id and indent are taken here. Styling keeps its defaults (not bold, underlined
      /// or italic, size 8, not a placeholder) until it is set through the properties.
      /// </summary>
      public Label(string text, int id, int indent)
      {
         default_initialization();
         Text = text;
         Id = id;
         IndentLevel = indent;
      }


      public string Text
      {
         get { return m_Text; }
         set { m_Text = value; }
      }

      public int Id
      {
         get { return m_Id; }
         set { m_Id = value; }
      }

      public int IndentLevel
      {
         get { return m_IndentLevel; }
         set { m_IndentLevel = value; }
      }

      public bool Bold
      {
         get { return m_Bold; }
         set { m_Bold = value; }
      }

      public bool Underline
      {
         get { return m_Underline; }
         set { m_Underline = value; }
      }

      public bool Italic
      {
         get { return m_Italic; }
         set { m_Italic = value; }
      }

      public int FontSize
      {
         get { return m_FontSize; }
         set { m_FontSize = value; }
      }

      public bool PlaceHolder
      {
         get { return m_PlaceHolder; }
         set { m_PlaceHolder = value; }
      }
   }

   [Serializable()]
   public class ResolvedMnemonic
   {
      public string mnemonic;
      public bool resolved;
      public string status;

      /// <summary>
      /// No parameterless constructor is declared, so every instance must be built with all three
      /// values supplied.
      /// </summary>
      public ResolvedMnemonic(string mnemonic, bool resolved, string status)
      {
         this.mnemonic = mnemonic;
         this.resolved = resolved;
         this.status = status;
      }
   }
}
