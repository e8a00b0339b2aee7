Namespace Global.TestFixtures
Public Class Constants
    ''' <summary>
    ''' Line-feed styles handed to the editor's SetLineFeedStyle; R3 is the editor's default.
    ''' </summary>
    Public Class LineFeedStyle
        Public Const R3 = 0
        Public Const Dos = 1
        Public Const Unix = 2
        Public Const Mac = 3
    End Class
End Class
End Namespace
