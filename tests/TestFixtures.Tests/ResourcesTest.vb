''' <summary>
''' Uses reflection to check that the fixtures' string and byte-array resources each load non-empty,
''' and that there are exactly eighteen of them.
''' </summary>
<TestFixture()> _
Public Class ResourcesTest

    ' Every property of the fixtures' My.Resources module, read through the module itself.
    <Test()> Public Sub EveryResourceLoads()
        ' Single throws unless exactly one type name ends with this suffix.
        Dim resources As Type = GetType(EditorWrapper).Assembly.GetTypes().Single(Function(t) t.FullName.EndsWith("My.Resources.Resources"))
        Dim names As New List(Of String)
        For Each prop In resources.GetProperties(Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
            If prop.PropertyType Is GetType(String) OrElse prop.PropertyType Is GetType(Byte()) Then
                Dim value As Object = prop.GetValue(Nothing, Nothing)
                Assert.IsNotNull(value, prop.Name)
                ' Length is late-bound on Object, so it serves both String and Byte().
                Assert.Greater(value.Length, 0, prop.Name)
                names.Add(prop.Name)
            End If
        Next
        ' Adding or removing a string or byte-array resource means updating this count.
        Assert.AreEqual(18, names.Count)
    End Sub

End Class
