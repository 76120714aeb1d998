''' <summary>
''' Checks that invented, empty and Nothing keys are all refused, and that a key stored in the
''' current user's registry settings does not unlock a service created after it was written.
''' </summary>
Public Class LicenseTests
    <Fact>
    Public Sub MadeUpKeysAreRefusedAndTheLibraryStaysLocked()
        Dim service As New UPSShippingService()
        Assert.False(service.UnlockComponent("ABC-123"))
        Assert.False(service.UnlockComponent(""))
        Assert.False(service.UnlockComponent(Nothing))
        Assert.False(service.IsUnlocked)
    End Sub

    <Fact>
    Public Sub AStoredKeyThatDoesNotBelongToThisMachineDoesNotUnlock()
        Const settingsPath As String = "SOFTWARE\UPSShippingTool\Settings"
        Using settings As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(settingsPath)
            settings.SetValue("UnlockKey", "ABC-123")
        End Using
        Try
            Dim service As UPSShippingService = NewServiceWithCredentials()
            Assert.Equal(Locked, service.VoidTestRequest("1Z12345E0390817264").TransactionErrorMessage)
            Assert.False(service.IsUnlocked)
        Finally
            ' Deleting the subkey tree in Finally removes the planted key even when an assertion
            ' fails, so it cannot reach other tests that read the same settings path.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(settingsPath)
        End Try
    End Sub
End Class
