/*
 * Serializable set of workbook output choices: orientation, date format, decimal places, format
 * style, first row and column, and the start and end date specifications.
 */
using System;

namespace LANBEFEN.Application
{
	/// <summary>
	/// Summary description for WorkbookSettings.
	/// </summary>
    [Serializable()] public class WorkbookSettings
	{
		public Orientation orientation;
		public UserProfile.DownloadDateFormat dateFormat;
		public StartDateSpecification startDateSpecification;
		public EndDateSpecification endDateSpecification;
        public int numDecimals = 2;
        public ExcelFormat excelFormat = ExcelFormat.Fancy;
        public int startRow = 1;
        public int startColumn = 1;

        /// <summary>
        /// Both date specifications are created here, so neither is null after construction. They
        /// are public fields, though, so a caller can still replace either one with null.
        /// </summary>
        public WorkbookSettings()
		{
			startDateSpecification = new StartDateSpecification();
			endDateSpecification = new EndDateSpecification();
		}
	}
}
