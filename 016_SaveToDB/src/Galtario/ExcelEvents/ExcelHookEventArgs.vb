' An empty event-argument type deriving from EventArgs that carries no data of its own.
Namespace Galtario.ExcelEvents

Friend Class ExcelHookEventArgs
    Inherits EventArgs
End Class

End Namespace
