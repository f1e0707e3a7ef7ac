''' <summary>
''' Checks that ClassSettings stores text and booleans. A second instance reads what the first one
''' wrote, and a second Write replaces the value. A boolean that was never written reads False
''' unless a default is given.
''' </summary>
Public Class SettingsTests
    <Fact> Sub WriteThenReadAndUpdate()
        Using settings As New ClassSettings
            settings.Write("Drucker", "Bon")
            Assert.Equal("Bon", settings.Read("Drucker"))
            settings.Write("Drucker", "Kueche")
            Assert.Equal("Kueche", settings.Read("Drucker"))
        End Using
        Using settings As New ClassSettings
            Assert.Equal("Kueche", settings.Read("Drucker"))
        End Using
    End Sub

    <Fact> Sub BooleansWithAndWithoutDefault()
        Using settings As New ClassSettings
            settings.WriteBoolean("Vollbild", True)
            Assert.True(settings.ReadBoolean("Vollbild"))
            Assert.False(settings.ReadBoolean("NieGesetzt"))
            Assert.True(settings.ReadBoolean("NieGesetzt", True))
        End Using
    End Sub
End Class
