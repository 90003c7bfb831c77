/*
 * Holds a user's chart display settings (title, footnote and legend placement, legend label kind,
 * three grid switches and the font) as private fields behind plain get/set properties. The
 * constructor resets every field to fixed defaults. A new instance therefore has the title at
 * left, the footnote at right, a bottom-left legend labelled by mnemonic, only the y grid on, and
 * Arial at size 14.
 */
using System;

namespace LANBEFEN.Application
{
	/// <summary>
	/// A simple class to hold graph profiles for the user
	/// </summary>
	[Serializable]
	public class GraphProfile
	{
		public enum TitleLocation { Left, Center, Right };
		public enum LegendLocation { Left, Right, BottomLeft, BottomCenter, BottomRight };
		public enum LegendLabel { Mnemonic, ShortLabel };  // mnemonic, labelShort

		private TitleLocation m_titleLocation;
		private TitleLocation m_footnoteLocation = TitleLocation.Right;
		private LegendLocation m_legendLocation = LegendLocation.BottomLeft;
		private LegendLabel m_legendLabel;
		private bool m_titleShortLabel = true;
		private bool m_xGrid;
		private bool m_yGrid = true;
		private bool m_yrGrid;
		private string m_fontName;
		private int m_fontSize = 14;

		/// <summary>
		/// Runs after the field initializers, so these values win; a changed default belongs here.
		/// The font name is the only value not already given by an initializer or the type's zero
		/// value, and would otherwise be null.
		/// </summary>
		private void default_initialization()
		{
			m_titleLocation     = TitleLocation.Left;
			m_footnoteLocation  = TitleLocation.Right;
			m_legendLocation    = LegendLocation.BottomLeft;
			m_legendLabel       = LegendLabel.Mnemonic;
			m_titleShortLabel   = true;
			m_xGrid             = false;
			m_yGrid			    = true;
			m_yrGrid            = false;
			m_fontName          = "Arial";
			m_fontSize          = 14;
		}

		public GraphProfile()
		{
			default_initialization();
		}

		public TitleLocation titleLocation
		{
			get { return m_titleLocation; }
			set { m_titleLocation = value; }
		}

		public TitleLocation footnoteLocation
		{
			get { return m_footnoteLocation; }
			set { m_footnoteLocation = value; }
		}

		public LegendLocation legendLocation
		{
			get { return m_legendLocation; }
			set { m_legendLocation = value; }
		}

		public LegendLabel legendLabel
		{
			get { return m_legendLabel; }
			set { m_legendLabel = value; }
		}

		public bool titleShortLabel
		{
			get { return m_titleShortLabel; }
			set { m_titleShortLabel = value; }
		}

		public bool xGrid
		{
			get { return m_xGrid; }
			set { m_xGrid = value; }
		}

		public bool yGrid
		{
			get { return m_yGrid; }
			set { m_yGrid = value; }
		}

		public bool yrGrid
		{
			get { return m_yrGrid; }
			set { m_yrGrid = value; }
		}

		/// <summary>
		/// Any string, including null, is stored as given.
		/// </summary>
		public string fontName
		{
			get { return m_fontName; }
			set { m_fontName = value; }
		}

		/// <summary>
		/// No range check: zero or negative sizes are stored as given.
		/// </summary>
		public int fontSize
		{
			get { return m_fontSize; }
			set { m_fontSize = value; }
		}
	}
}
