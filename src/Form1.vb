' Toggles Windows removable-storage policy by writing Deny_All, Deny_Read and Deny_Write DWORDs
' under the policy key, both machine-wide and under HKEY_USERS for the running account's SID. The
' two buttons write 0 or 1 to the same ten values, and the revert menu deletes them. All registry
' access goes through OpenBase, so every read and write uses the same registry view. After each
' change, RefreshPolicies asks Windows to reapply policy, and GetStatusText rereads the ten values
' so the message box shows what actually ended up stored.
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Text

Public Class Form1
    ' Rutas/GUIDs de las políticas de almacenamiento removible
    Private Const HKLM_BASE As String = "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices"
    ''' <summary>
    ''' These are used only as subkey names under the base path, where the per-class Deny_Read and
    ''' Deny_Write values live; Deny_All sits on the base key itself.
    ''' </summary>
    Private Const GUID_USB As String = "{53f5630d-b6bf-11d0-94f2-00a0c91efb8b}"
    Private Const GUID_WPD As String = "{F33FDC04-D1AC-4E8E-9A30-19BBD4B108AE}"

    ''' <summary>
    ''' Returns the SID string of the account the process runs as. It is used to reach that
    ''' account's hive under HKEY_USERS, so an elevated process running as another admin targets
    ''' that admin's hive.
    ''' </summary>
    Private Function GetCurrentSid() As String
        Return WindowsIdentity.GetCurrent().User.Value
    End Function

    ''' <summary>
    ''' Picks the 64-bit view on a 64-bit OS so a 32-bit build writes the real SOFTWARE\Policies key
    ''' instead of the WOW6432Node redirect, matching what the OS reads.
    ''' </summary>
    Private Function OpenBase(ByVal hive As RegistryHive) As RegistryKey
        Dim view As RegistryView = If(Environment.Is64BitOperatingSystem, RegistryView.Registry64, RegistryView.Registry32)
        Return RegistryKey.OpenBaseKey(hive, view)
    End Function

    ''' <summary>
    ''' CreateSubKey creates every missing key along the path, or opens the key if it already
    ''' exists; the returned handle is only disposed.
    ''' </summary>
    Private Sub EnsureKeyExists(ByVal hive As RegistryHive, ByVal subKeyPath As String)
        Using baseKey As RegistryKey = OpenBase(hive)
            Using subKey As RegistryKey = baseKey.CreateSubKey(subKeyPath)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Creating the path first guarantees the OpenSubKey below finds it, so the Nothing check only
    ''' covers a key that still cannot be opened for writing. The exception reaches the caller's
    ''' Catch and aborts the remaining writes.
    ''' </summary>
    Private Sub WriteDword(ByVal hive As RegistryHive, ByVal subKeyPath As String, ByVal valueName As String, ByVal value As Integer)
        Using baseKey As RegistryKey = OpenBase(hive)
            ' Crear/abrir la subclave completa (con posible GUID)
            Using subKey As RegistryKey = baseKey.CreateSubKey(subKeyPath)
            End Using
            ' Abrir en lectura/escritura para setear
            Using key As RegistryKey = baseKey.OpenSubKey(subKeyPath, True)
                If key Is Nothing Then
                    Throw New Exception("No se pudo abrir en modo escritura: " & subKeyPath)
                End If
                key.SetValue(valueName, value, RegistryValueKind.DWord)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' This is idempotent: a missing key is skipped, and DeleteValue with False does not throw for
    ''' a missing value. Running revert twice therefore succeeds.
    ''' </summary>
    Private Sub DeleteValue(ByVal hive As RegistryHive, ByVal subKeyPath As String, ByVal valueName As String)
        Using baseKey As RegistryKey = OpenBase(hive)
            Using key As RegistryKey = baseKey.OpenSubKey(subKeyPath, True)
                If key IsNot Nothing Then
                    key.DeleteValue(valueName, False)
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Nothing means the key or the value is absent, which the status text shows as "(no existe)".
    ''' A stored value that Convert.ToInt32 cannot parse throws instead.
    ''' </summary>
    Private Function ReadDwordOrNull(ByVal hive As RegistryHive, ByVal subKeyPath As String, ByVal valueName As String) As Integer?
        Using baseKey As RegistryKey = OpenBase(hive)
            Using key As RegistryKey = baseKey.OpenSubKey(subKeyPath, False)
                If key Is Nothing Then
                    Return Nothing
                End If
                Dim v = key.GetValue(valueName, Nothing)
                If v Is Nothing Then
                    Return Nothing
                End If
                Return Convert.ToInt32(v)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs gpupdate for the computer and then the user; cmd's &amp; runs the second even if the
    ''' first fails. WaitForExit blocks the calling UI thread until both finish. Any failure to
    ''' start is swallowed, so callers still show their result.
    ''' </summary>
    Private Sub RefreshPolicies()
        Try
            Dim psi As New ProcessStartInfo()
            psi.FileName = "cmd.exe"
            psi.Arguments = "/c gpupdate /target:computer /force & gpupdate /target:user /force"
            psi.Verb = "runas"
            psi.CreateNoWindow = True
            psi.WindowStyle = ProcessWindowStyle.Hidden
            Using p As Process = Process.Start(psi)
                p.WaitForExit()
            End Using
        Catch
            ' Continuar; el refresh es opcional (pero ayuda a aplicar cambios)
        End Try

        ' Intento extra y silencioso de refresco de política en explorer
        Dim res As IntPtr = IntPtr.Zero
        ' SMTO_ABORTIFHUNG = 0x2
        Native.SendMessageTimeout(New IntPtr(Native.HWND_BROADCAST), Native.WM_SETTINGCHANGE, IntPtr.Zero, "Policy", &H2, 2000, res)
    End Sub

    ''' <summary>
    ''' Yields a path like "S-1-5-21-…\SOFTWARE\Policies\…" under HKEY_USERS, which is the same data
    ''' as that account's HKEY_CURRENT_USER. The SID is resolved again on every call.
    ''' </summary>
    Private Function HKU_BASE_FOR_CURRENT() As String
        Return GetCurrentSid() & "\SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices"
    End Function

    ''' <summary>
    ''' Each tuple holds the hive, the key path and the display label. The label also determines
    ''' which value is read, so it must contain the exact value name.
    ''' </summary>
    Private Function GetStatusText() As String
        Dim arr = New Tuple(Of RegistryHive, String, String)() {
            Tuple.Create(RegistryHive.LocalMachine, HKLM_BASE, "HKLM Deny_All"),
            Tuple.Create(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_USB, "HKLM USB Deny_Read"),
            Tuple.Create(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_USB, "HKLM USB Deny_Write"),
            Tuple.Create(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_WPD, "HKLM WPD Deny_Read"),
            Tuple.Create(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_WPD, "HKLM WPD Deny_Write"),
            Tuple.Create(RegistryHive.Users, HKU_BASE_FOR_CURRENT(), "HKU Deny_All"),
            Tuple.Create(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_USB, "HKU USB Deny_Read"),
            Tuple.Create(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_USB, "HKU USB Deny_Write"),
            Tuple.Create(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_WPD, "HKU WPD Deny_Read"),
            Tuple.Create(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_WPD, "HKU WPD Deny_Write")
        }

        Dim sb As New StringBuilder()
        For Each it In arr
            ' Resolver Deny_All/Deny_Read/Deny_Write segun el texto del item
            Dim vName As String
            ' The order of the tests matters: anything without Deny_All or Deny_Read falls through
            ' to Deny_Write. For example, "HKU WPD Deny_Read" reads Deny_Read, and "HKLM USB
            ' Deny_Write" reads Deny_Write.
            If it.Item3.Contains("Deny_All") Then
                vName = "Deny_All"
            ElseIf it.Item3.Contains("Deny_Read") Then
                vName = "Deny_Read"
            Else
                vName = "Deny_Write"
            End If
            Dim val As Integer? = ReadDwordOrNull(it.Item1, it.Item2, vName)
            ' Produces one line per entry, e.g. "HKLM Deny_All = 0" or "HKU USB Deny_Read = (no
            ' existe)".
            sb.AppendLine(it.Item3 & " = " & If(val.HasValue, val.Value.ToString(), "(no existe)"))
        Next
        Return sb.ToString()
    End Function


    ''' <summary>
    ''' Allows access by writing 0 to all ten values. HKLM is written first and needs administrator
    ''' rights, so without elevation the first write throws and nothing further is written.
    ''' </summary>
    Private Sub activacion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles activacionBoton.Click
        Try
            ' 0 = permitido
            ' HKLM subclaves
            WriteDword(RegistryHive.LocalMachine, HKLM_BASE, "Deny_All", 0)
            ' Each call opens the base key again and creates any missing path, so the first run
            ' builds the GUID subkeys.
            WriteDword(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_USB, "Deny_Read", 0)
            WriteDword(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_USB, "Deny_Write", 0)
            WriteDword(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_WPD, "Deny_Read", 0)
            WriteDword(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_WPD, "Deny_Write", 0)

            ' HKU subclaves
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT(), "Deny_All", 0)
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_USB, "Deny_Read", 0)
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_USB, "Deny_Write", 0)
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_WPD, "Deny_Read", 0)
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_WPD, "Deny_Write", 0)

            ' The refresh and status are reached only if all ten writes succeeded. A failure
            ' partway through leaves the earlier values in place and skips the refresh.
            RefreshPolicies()
            MessageBox.Show("ACCESO PERMITIDO." & Environment.NewLine & Environment.NewLine & GetStatusText() & Environment.NewLine & _
                            "Si no ves efecto, desconecta y vuelve a conectar el USB.", "Activación", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "Activación", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors activacion_Click with 1 in every value, covering the same hives, keys and order, and
    ''' with the same partial-write behaviour on failure.
    ''' </summary>
    Private Sub desactivacion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles desactivacionBoton.Click
        Try
            ' 1 = denegado
            ' HKLM subclaves
            WriteDword(RegistryHive.LocalMachine, HKLM_BASE, "Deny_All", 1)
            WriteDword(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_USB, "Deny_Read", 1)
            WriteDword(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_USB, "Deny_Write", 1)
            WriteDword(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_WPD, "Deny_Read", 1)
            WriteDword(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_WPD, "Deny_Write", 1)

            ' HKU subclaves
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT(), "Deny_All", 1)
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_USB, "Deny_Read", 1)
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_USB, "Deny_Write", 1)
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_WPD, "Deny_Read", 1)
            WriteDword(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_WPD, "Deny_Write", 1)

            RefreshPolicies()
            MessageBox.Show("ACCESO BLOQUEADO." & Environment.NewLine & Environment.NewLine & GetStatusText() & Environment.NewLine & _
                            "Desconecta y reconecta el dispositivo para forzar el bloqueo.", "Desactivación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "Desactivación", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Deleting the values, instead of writing 0, returns each setting to not configured. The keys
    ''' themselves stay, and the status then lists every entry as "(no existe)".
    ''' </summary>
    Private Sub RevertirToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RevertirToolStripMenuItem.Click
        Try
            ' Borrar los valores editables en lugar de dejarlos a 0
            DeleteValue(RegistryHive.LocalMachine, HKLM_BASE, "Deny_All")
            DeleteValue(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_USB, "Deny_Read")
            DeleteValue(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_USB, "Deny_Write")
            DeleteValue(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_WPD, "Deny_Read")
            DeleteValue(RegistryHive.LocalMachine, "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices\" & GUID_WPD, "Deny_Write")

            DeleteValue(RegistryHive.Users, HKU_BASE_FOR_CURRENT(), "Deny_All")
            DeleteValue(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_USB, "Deny_Read")
            DeleteValue(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_USB, "Deny_Write")
            DeleteValue(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_WPD, "Deny_Read")
            DeleteValue(RegistryHive.Users, HKU_BASE_FOR_CURRENT() & "\" & GUID_WPD, "Deny_Write")

            ' The refresh also runs here, so the removed values stop being applied without waiting
            ' for the next policy cycle.
            RefreshPolicies()
            MessageBox.Show("VALORES REVERTIDOS." & Environment.NewLine & Environment.NewLine & GetStatusText(), "Revertir", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "Revertir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Sets the tooltip text on each hover; every call replaces the previous text for the same
    ''' control.
    ''' </summary>
    Private Sub activacionBoton_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles activacionBoton.MouseHover
        ToolTip1.SetToolTip(activacionBoton, "Permite el acceso a almacenamiento removible (USB/WPD).")
    End Sub

    Private Sub desactivacionBoton_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles desactivacionBoton.MouseHover
        ToolTip1.SetToolTip(desactivacionBoton, "Bloquea lectura/escritura en dispositivos removibles.")
    End Sub

    ''' <summary>
    ''' Shows a fixed about box; it touches no registry or policy state.
    ''' </summary>
    Private Sub InformacionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InformacionToolStripMenuItem.Click
        MessageBox.Show("Creado y desarrollado por Equipo Ejemplo" & Environment.NewLine & _
                        "Derechos de autor y Copyright © 2025", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
