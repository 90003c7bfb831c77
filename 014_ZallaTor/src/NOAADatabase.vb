''' <summary>
''' Connects the host's database interface to NOAA data. Series reads and attribute lookups are
''' delegated to a clsJsonResponseReader built from the shared preferences. Any failure is raised as
''' a COMException carrying the reader's message or a fallback text. Searches run in two phases:
''' SearchByAttributes or SearchByBrowser fills searchEnumerator with a table mapping ids to
''' attribute tables, and the host then pulls one result per SearchNext call until it returns False.
''' SearchAbort discards any pending results.
''' </summary>
Public Class NOAADatabase
	Implements EViewsAllatia.IDatabase

	''' <summary>
	''' Owning manager, handed to the browse dialog in SearchByBrowser.
	''' </summary>
	Private manager As NOAADatabaseMgr
	''' <summary>
	''' This is the same NOAAPrefs instance the manager holds, since a class is a reference type, so
	''' preference changes made through the manager remain visible here.
	''' </summary>
	Private mPrefs As NOAADatabaseMgr.NOAAPrefs
	Private parser As clsJsonResponseReader
	Dim browserStartupCategory As Integer = -1
	''' <summary>
	''' Holds the pending search results: it is set by SearchByAttributes or SearchByBrowser,
	''' advanced by SearchNext, and set to Nothing when results run out or on SearchAbort.
	''' </summary>
	Dim searchEnumerator As System.Collections.IDictionaryEnumerator = Nothing

	Sub New(ByRef mgr As NOAADatabaseMgr, ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs)
		manager = mgr
		mPrefs = rPrefs
		' One parser is created per open database and reused by every read and search.
		parser = New clsJsonResponseReader(mPrefs)
	End Sub

	Sub BeginWrite(label As String) Implements EViewsAllatia.IDatabase.BeginWrite

	End Sub

	Sub Close() Implements EViewsAllatia.IDatabase.Close

	End Sub

	Sub CopyObject(srcObjectId As String, ByRef destObjectId As String, Optional overwrite As Boolean = False) Implements EViewsAllatia.IDatabase.CopyObject

	End Sub

	Sub DeleteObject(objectId As String) Implements EViewsAllatia.IDatabase.DeleteObject

	End Sub

	Function DoCommand(commandId As String, args As Object) As Object Implements EViewsAllatia.IDatabase.DoCommand
		Return Nothing
	End Function

	Sub EndWrite(reserved As Integer) Implements EViewsAllatia.IDatabase.EndWrite

	End Sub

	Function GetAttributes() As Object Implements EViewsAllatia.IDatabase.GetAttributes
		Return Nothing
	End Function

	Function GetCommandIds() As Object Implements EViewsAllatia.IDatabase.GetCommandIds
		Return Nothing
	End Function

	Sub ListObjectAttributes(ByRef attributeList As String, delim As String, ByRef scanForCustom As Boolean) Implements EViewsAllatia.IDatabase.ListObjectAttributes

	End Sub

	Sub ReadObject(objectId As String, destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsAllatia.IDatabase.ReadObject
		Dim errMsg As String = ""
		' ReadSeries fills attr, vals and ids through its ByRef arguments and reports failure by
		' returning False, with errMsg possibly explaining why.
		If Not parser.ReadSeries(objectId, attr, vals, ids, errMsg) Then
			If errMsg.Length = 0 Then
				' An empty message from the reader still raises an error, using this fallback
				' text, so the host always gets a message with the exception.
				errMsg = "NOAA does not return any data."
			End If
			Throw New System.Runtime.InteropServices.COMException(errMsg, -2147219387)
		End If
	End Sub

	Sub ReadObjectAttributes(objectId As String, destFreqInfo As String, ByRef attr As Object) Implements EViewsAllatia.IDatabase.ReadObjectAttributes
		Dim errMsg As String = ""
		' Follows the same pattern as ReadObject, but fetches only the attributes and passes
		' Nothing as the last argument.
		If Not parser.ReadSeriesAttributes(objectId, attr, errMsg, Nothing) Then
			If errMsg.Length = 0 Then
				errMsg = "NOAA does not return any data."
			End If
			Throw New System.Runtime.InteropServices.COMException(errMsg, -2147219387)

		End If
	End Sub

	Sub ReadObjects(objectIds As Object, destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsAllatia.IDatabase.ReadObjects

	End Sub

	Sub RenameObject(srcObjectId As String, destObjectId As String) Implements EViewsAllatia.IDatabase.RenameObject

	End Sub

	Sub SearchAbort() Implements EViewsAllatia.IDatabase.SearchAbort
		searchEnumerator = Nothing
	End Sub

	Sub SearchByAttributes(searchExpression As String, attrNames As String) Implements EViewsAllatia.IDatabase.SearchByAttributes
		Dim errMsg As String = ""
		' The reader returns a Hashtable keyed by series id, or Nothing on failure with the reason
		' in errMsg; SearchNext reads each value as a Hashtable of attributes.
		Dim list As Hashtable = parser.SearchSeriesByAttributes(searchExpression, errMsg)
		If Not list Is Nothing Then
			searchEnumerator = list.GetEnumerator
		Else
			Throw New System.Runtime.InteropServices.COMException(errMsg, -2147219387)
		End If
	End Sub

	Function SearchByBrowser(browserArgs As Object, ByRef attrNames As String) As Object Implements EViewsAllatia.IDatabase.SearchByBrowser
		Dim list As New List(Of String)
		Dim datasetAttrs As New Hashtable
		' The Using block disposes the dialog on both the OK path and the cancel path, including
		' when the exception is thrown.
		Using f As New frmMain(manager)
		Dim result As DialogResult = f.ShowDialog
		If result = DialogResult.OK Then
			list = f.mSelectedSeriesIds
			datasetAttrs = f.mDatasetAttrs
			Dim series As New Hashtable
			' Frequency and dates come from the dataset-wide attributes and are copied to every
			' selected series; a missing key reads back as Nothing from the Hashtable.
			Dim frequency As String = datasetAttrs("freq")
			Dim maxDate As String = datasetAttrs("maxdate")
			Dim endDate As String = datasetAttrs("enddate")
			Dim startDate As String = datasetAttrs("startdate")
			For Each strSeriesId As String In list
				Dim seriesAttrs As New Hashtable
				Dim parts() As String = strSeriesId.Split(".") 'e.g., SO2.KYL001.001 -- pollutardt.sitelocid.samplelength.samplesitevisit
				seriesAttrs.Add("description", parts(0))	 'gas
				seriesAttrs.Add("start", startDate)
				' Ids with four dot-separated parts end at maxdate and all others at enddate; for
				' example, SO2.KYL001.001 has three parts, so it gets enddate.
				If parts.Count = 4 Then
					seriesAttrs.Add("end", maxDate)
				Else
					seriesAttrs.Add("end", endDate)
				End If

				seriesAttrs.Add("last_update", maxDate)
				seriesAttrs.Add("freq", frequency)
				' Hashtable.Add throws on a repeated id, and the Hashtable's enumeration order
				' need not match the selection order.
				series.Add(strSeriesId, seriesAttrs)
			Next

			searchEnumerator = series.GetEnumerator

		Else
			' Cancelling the dialog is reported as a COMException with an empty message rather
			' than as an empty result.
			Throw New System.Runtime.InteropServices.COMException("", -2147220090)
		End If
		End Using
		' Nothing is returned here; the host fetches the selected series through SearchNext.
		Return Nothing
	End Function

	Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements EViewsAllatia.IDatabase.SearchNext

		' A successful search must come first, and after the last item the enumerator is cleared,
		' so another search has to run before this is called again.
		If searchEnumerator.MoveNext Then
			objectId = searchEnumerator.Key
			Dim seriesAttrs As Hashtable = searchEnumerator.Value
			' Object(4, 1) is a 5-by-2 array: column 0 holds the attribute name and column 1 its
			' value, in five fixed rows.
			attr = New Object(4, 1) {}
			attr(0, 0) = "description" : attr(0, 1) = seriesAttrs("description")
			attr(1, 0) = "freq" : attr(1, 1) = seriesAttrs("freq")
			attr(2, 0) = "start" : attr(2, 1) = seriesAttrs("start")
			attr(3, 0) = "end" : attr(3, 1) = seriesAttrs("end")
			attr(4, 0) = "last_update" : attr(4, 1) = seriesAttrs("last_update")

			Return True
		Else
			searchEnumerator = Nothing
			Return False
		End If
	End Function

	Sub SetAttributes(attr As Object) Implements EViewsAllatia.IDatabase.SetAttributes

	End Sub

	Sub WriteObject(ByRef objectId As String, attr As Object, vals As Object, ids As Object, overwriteMode As EViewsAllatia.WriteType) Implements EViewsAllatia.IDatabase.WriteObject

	End Sub

	Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, attr As Object, vals As Object, ids As Object, overwriteMode As EViewsAllatia.WriteType) Implements EViewsAllatia.IDatabase.WriteObjects

	End Sub
End Class
