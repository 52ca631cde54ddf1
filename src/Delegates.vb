''' <summary>
''' Declares nineteen event handler signatures, each taking the raising object as sender plus an
''' event-data argument. Nine of them share CellEventArgs, and three (value needed, value pushed and
''' default value needed) share CellValueEventArgs. NewRowNeededHandler takes plain EventArgs, and
''' the edit, resize, click and validating handlers each get a dedicated class. The Before and
''' validating argument types carry a writable Cancel flag that their After counterparts lack.
''' </summary>
Public Delegate Sub AfterEditEventHandler(ByVal sender As Object, ByVal e As AfterEditEventArgs)
Public Delegate Sub AfterUserResizeEventHandler(ByVal sender As Object, ByVal e As AfterUserResizeEventArgs)
Public Delegate Sub BeforeEditEventHandler(ByVal sender As Object, ByVal e As BeforeEditEventArgs)
Public Delegate Sub BeforeUserResizeEventHandler(ByVal sender As Object, ByVal e As BeforeUserResizeEventArgs)
Public Delegate Sub CellButtonClickEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
Public Delegate Sub CellClickEventHandler(ByVal sender As Object, ByVal e As CellClickEventArgs)
Public Delegate Sub CellEnterEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
Public Delegate Sub CellLeaveEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
Public Delegate Sub CellValidatingEventHandler(ByVal sender As Object, ByVal e As CellValidatingEventArgs)
Public Delegate Sub CellValueChangedEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
Public Delegate Sub CellValueChangingEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
Public Delegate Sub CellValueNeededEventHandler(ByVal sender As Object, ByVal e As CellValueEventArgs)
Public Delegate Sub CellValuePushedEventHandler(ByVal sender As Object, ByVal e As CellValueEventArgs)
Public Delegate Sub ComboDropDownClosedEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
Public Delegate Sub ComboDropDownEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
Public Delegate Sub DefaultValueNeededHandler(ByVal sender As Object, ByVal e As CellValueEventArgs)
Public Delegate Sub NewRowNeededHandler(ByVal sender As Object, ByVal e As System.EventArgs)
Public Delegate Sub RowEnterEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
Public Delegate Sub RowLeaveEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
