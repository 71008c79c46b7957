Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' An object that holds a reference to an engine (the running IxdaTra engine, or a subclass of it).
''' </summary>
Public Interface IIxdaTraReference(Of T)
    Property Engine() As T
End Interface
