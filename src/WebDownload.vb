Imports Microsoft.VisualBasic
Imports System.Net
Imports System.Web

''' <summary>
''' Extends WebClient so that every request it creates carries this instance's Timeout, in
''' milliseconds.
''' </summary>
Public Class WebDownload
	Inherits System.Net.WebClient

	Public Property Timeout As Integer

	Public Sub New()
		' 3,600,000 milliseconds, one hour.
		Me.New(60 * 60 * 1000)
	End Sub
	Public Sub New(timeout As Integer)
		Me.Timeout = timeout
	End Sub
	''' <summary>
	''' Timeout is read each time a request is built, so changing it affects only later requests.
	''' </summary>
	Protected Overrides Function GetWebRequest(address As Uri) As WebRequest
		Dim request As WebRequest = MyBase.GetWebRequest(address)
		If request IsNot Nothing Then
			request.Timeout = Me.Timeout
		End If

		Return request
	End Function
End Class
