Namespace Global.TestFixtures
''' <summary>
''' Character codes handed to the editor's MockCharPress, which takes 13 for Enter.
''' </summary>
Public Class Keys
    Public Const Enter = 13
    Public Const C = 99
    Public Const G = 103
    Public Const L = 108
    Public Const Underscore = 95
End Class
End Namespace
