' Stand-in for the running-object lookup of the GUI scripting host, which can't be had here.
' Under Mono, Microsoft.VisualBasic's GetObject throws "Cannot create ActiveX component"; this
' module lies in the global namespace, so an unqualified GetObject binds to it first and hands back
' the object registered under that name through CreateObject.
Namespace Global
Public Module ScriptingObjects
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        Return CreateObject(If([Class], PathName))
    End Function
End Module
End Namespace

Namespace Global.SapGui
''' <summary>
''' Stand-in for the object that the running GUI host registers as "SAPGUI": it hands out the one
''' scripting engine of this process.
''' </summary>
<Runtime.InteropServices.ProgId("SAPGUI")>
Public Class GuiHost
    Private Shared ReadOnly engine As New GuiApplication

    Public Function GetScriptingEngine() As Object
        Return engine
    End Function
End Class
End Namespace
