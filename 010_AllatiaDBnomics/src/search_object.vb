''' <summary>
''' Plain records for search results, providers and datasets; search_object creates its parent
''' provider_object, so dataset_parent starts non-null.
''' </summary>
Public Class search_object
	Public dataset_code As String
    Public dataset_name As String
    Public dataset_parent As provider_object

	Public Sub New()

		dataset_parent = New provider_object()

    End Sub

    
End Class

Public Class provider_object
    Public provider_code As String
    Public provider_name As String
End Class
Public Class dataset_object
    Public dataset_code As String
    Public dataset_name As String
End Class
