Namespace Utils
	''' <summary>
	''' List of strings, as FtpClient.GetFileList returns it.
	''' </summary>
	Friend Class StringList
		Inherits BaseList

		Public Shared Function CreateByArray(ByVal theStrings() As String) As StringList
			Dim Result As New StringList
			Result.AddArray(theStrings)
			Return Result
		End Function
	End Class
End Namespace
