''' <summary>
''' Checks that the resource manager loads the invariant-culture resource set itself, without
''' parent-culture fallback.
''' </summary>
Public Class ResourcesTests
    <Fact>
    Public Sub ResourceManagerFindsInvariantResourceSet()
        Assert.NotNull(Global.My.Resources.ResourceManager.GetResourceSet(Globalization.CultureInfo.InvariantCulture, True, False))
    End Sub
End Class
