' Sends trace text to both the Trace listeners and the console, and can be called by reference
' across remoting boundaries.
Namespace com.sap.bi.et.precalculation
  Public Class RemoteTraceIPC
    Inherits System.MarshalByRefObject

    Public Sub addTrace(ByVal iMessage As String)
      System.Diagnostics.Trace.WriteLine(iMessage)
      Console.WriteLine(iMessage) ' write messages into console 
    End Sub

    Public Sub clearTrace()
      BExTrace.ClearTraceString()
    End Sub

  End Class

End Namespace
