''' <summary>
''' Handlers get the sender and the clicked hyperlink's cell and URL.
''' </summary>
Public Delegate Sub HyperLinkClickEventHandler(ByVal sender As Object, ByVal e As HyperLinkClickEventArgs)
