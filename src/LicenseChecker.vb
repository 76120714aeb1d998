''' <summary>
''' The unlock check for confirm, accept, void and printing. A key is accepted only when it is the
''' hash of the salt and this machine's hash; an accepted key is stored under HKEY_CURRENT_USER so
''' that later instances on the same machine find it again through LockController.
''' </summary>
Friend Class LicenseChecker
    Private Const KeyValueName As String = "UnlockKey"
    Private _salt As String
    Private _registryPath As String
    Private _machineHash As String = ""
    Private _acceptedMachineHash As String = ""
    Private _unlocked As Boolean = False

    Public Sub New(ByVal salt As String, ByVal registryPath As String)
        _salt = salt
        _registryPath = registryPath
        ReCalculateMachineHash()
    End Sub

    Friend ReadOnly Property IsDLLUnlocked() As Boolean
        Get
            Return _unlocked
        End Get
    End Property

    ''' <summary>
    ''' The machine hash is taken from the machine name, the operating system and the processor
    ''' count.
    ''' </summary>
    Friend Sub ReCalculateMachineHash()
        _machineHash = HashText(Environment.MachineName & "|" & Environment.OSVersion.ToString() & "|" & Environment.ProcessorCount)
    End Sub

    ''' <summary>
    ''' Nothing, "" and any key that does not belong to this salt and machine return False and
    ''' leave the state as it was.
    ''' </summary>
    Friend Function UnlockDll(ByVal key As String) As Boolean
        If Not IsKeyForThisMachine(key) Then Return False
        Try
            Using settings As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(_registryPath)
                settings.SetValue(KeyValueName, key.Trim())
            End Using
        Catch ex As Exception
            ' The unlock still holds for this instance when the key cannot be stored.
        End Try
        Unlock()
        Return True
    End Function

    ''' <summary>
    ''' Re-reads the stored key at the start of confirm, accept and void; only a key that still
    ''' belongs to this machine unlocks, anything else locks.
    ''' </summary>
    Friend Sub LockController()
        Dim storedKey As String = Nothing
        Try
            Using settings As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(_registryPath)
                If Not IsNothing(settings) Then storedKey = CStr(settings.GetValue(KeyValueName))
            End Using
        Catch ex As Exception
            storedKey = Nothing
        End Try
        If IsKeyForThisMachine(storedKey) Then
            Unlock()
        Else
            _unlocked = False
        End If
    End Sub

    ''' <summary>
    ''' Locks again when the machine hash has changed since the key was accepted.
    ''' </summary>
    Friend Sub ValidateSession()
        If _unlocked AndAlso _acceptedMachineHash <> _machineHash Then _unlocked = False
    End Sub

    Private Sub Unlock()
        _unlocked = True
        _acceptedMachineHash = _machineHash
    End Sub

    Private Function IsKeyForThisMachine(ByVal key As String) As Boolean
        If IsNothing(key) OrElse key.Trim() = "" Then Return False
        Return String.Equals(key.Trim(), HashText(_salt & "|" & _machineHash), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function HashText(ByVal text As String) As String
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text))).Replace("-", "")
        End Using
    End Function
End Class
