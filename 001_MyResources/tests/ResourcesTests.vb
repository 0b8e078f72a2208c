''' <summary>
''' Checks that the invariant-culture resource set loads without falling back to parents. It then
''' sets the shared resource culture to de-DE and expects Nothing for an unknown resource name.
''' </summary>
Public Class ResourcesTests

    <Fact>
    Public Sub ResourceManagerFindsItsSetAndCultureLookupsGiveNothingForUnknownNames()
        Assert.NotNull(Global.My.Resources.ResourceManager.GetResourceSet(CultureInfo.InvariantCulture, True, False))
        Global.My.Resources.Culture = New CultureInfo("de-DE")
        Assert.Null(Global.My.Resources.ResourceManager.GetString("Unknown", Global.My.Resources.Culture))
    End Sub

End Class
