Imports System.Web.UI.WebControls

''' <summary>
''' A numeric link of a grid's pager. Its Page command bubbles up to the grid that holds it; the
''' callback argument is kept for a grid that pages by callbacks.
''' </summary>
Public Class PagerLinkButton
    Inherits LinkButton
    Private ReadOnly _container As GridView
    Private _callbackArgument As String

    Public Sub New(ByVal container As GridView)
        _container = container
    End Sub

    Public Sub EnableCallback(ByVal argument As String)
        _callbackArgument = argument
    End Sub
End Class
