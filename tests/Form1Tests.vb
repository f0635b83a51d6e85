Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' The jobs of the program, through the Form1 that My.Application creates as its main form. Under
''' Mono the registry lives in files under MONO_REGISTRY_PATH, which the README's test command points
''' at a fresh folder. Every box a click shows is read and closed by BoxShownBy.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Root of every policy key, used relative to HKEY_LOCAL_MACHINE and relative to each account
    ''' key under HKEY_USERS; the two GUID strings below are appended to it to name the subkeys that
    ''' hold Deny_Read and Deny_Write.
    ''' </summary>
    Private Const BASE As String = "SOFTWARE\Policies\Microsoft\Windows\RemovableStorageDevices"
    Private Const USB As String = "\{53f5630d-b6bf-11d0-94f2-00a0c91efb8b}"
    Private Const WPD As String = "\{F33FDC04-D1AC-4E8E-9A30-19BBD4B108AE}"

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this cleanup runs before each one; passing
    ''' False lets DeleteSubKeyTree return quietly when the tree is already absent.
    ''' </summary>
    Public Sub New()
        ' Each test starts with no policy values.
        Registry.LocalMachine.DeleteSubKeyTree(BASE, False)
        ' Only the policy subtree inside each account key is removed, and the account keys stay,
        ' which PolicyValues relies on when it expects exactly one.
        For Each sid In Registry.Users.GetSubKeyNames()
            Registry.Users.DeleteSubKeyTree(sid & "\" & BASE, False)
        Next
    End Sub

    Private Shared Function MainForm() As Form1
        ' The application object is built but never run, so no message loop starts and the form is
        ' never shown.
        Dim app As New Global.UsbProtect.My.MyApplication()
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' OnCreateMainForm is not public; invoking it fills the protected MainForm property read
        ' on the next line, and Assert.IsType fails the test unless that is a Form1.
        app.GetType().GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
        Return Assert.IsType(Of Form1)(app.GetType().GetProperty("MainForm", flags).GetValue(app))
    End Function

    Private Shared Sub Raise(ByVal control As Control, ByVal onEvent As String)
        ' onEvent must name a protected instance method of Control that takes one EventArgs, such
        ' as "OnClick" or "OnMouseHover"; calling it raises the event to the form's handlers
        ' without any real input.
        GetType(Control).GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>Runs the action and returns the caption and the text of the box it shows.</summary>
    Private Shared Function BoxShownBy(ByVal action As Action) As String()
        Dim shown As String() = Nothing
        ' The box blocks the action inside its own message loop, and that loop still delivers this
        ' timer's Tick, so the box can be found and closed every 100 ms while the action waits.
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ' The box is recognised only by its type name, and its body text is read from
                    ' the private field msgbox_text by reflection.
                    Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                    If box IsNot Nothing Then
                        ' Stopping the timer before Close keeps a later tick from reading a box
                        ' that is already closing.
                        timer.Stop()
                        shown = {box.Text, CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))}
                        box.Close()
                    End If
                End Sub
            timer.Start()
            action()
        End Using
        ' If the action returns without showing any box, shown is still Nothing and the test fails
        ' here.
        Assert.NotNull(shown)
        Return shown
    End Function

    Private Shared Function LinesEndingIn(ByVal text As String, ByVal ending As String) As Integer
        ' Counts whole lines; for "A = 1" & NewLine & "B = 0" with ending " = 1" the result is 1.
        Return text.Split({Environment.NewLine}, StringSplitOptions.None).Count(Function(l) l.EndsWith(ending))
    End Function

    ''' <summary>The ten policy values, HKLM first, then the one account under HKEY_USERS.</summary>
    Private Shared Function PolicyValues() As Object()
        ' Assert.Single fails the test unless HKEY_USERS holds exactly one account key.
        Dim userBase = Assert.Single(Registry.Users.GetSubKeyNames()) & "\" & BASE
        Return {Read(Registry.LocalMachine, BASE, "Deny_All"),
                Read(Registry.LocalMachine, BASE & USB, "Deny_Read"), Read(Registry.LocalMachine, BASE & USB, "Deny_Write"),
                Read(Registry.LocalMachine, BASE & WPD, "Deny_Read"), Read(Registry.LocalMachine, BASE & WPD, "Deny_Write"),
                Read(Registry.Users, userBase, "Deny_All"),
                Read(Registry.Users, userBase & USB, "Deny_Read"), Read(Registry.Users, userBase & USB, "Deny_Write"),
                Read(Registry.Users, userBase & WPD, "Deny_Read"), Read(Registry.Users, userBase & WPD, "Deny_Write")}
    End Function

    Private Shared Function Read(ByVal root As RegistryKey, ByVal subKey As String, ByVal name As String) As Object
        Using key = root.OpenSubKey(subKey)
            ' A missing key and a missing value both come back as Nothing, which is how the revert
            ' test sees deleted values.
            Return If(key Is Nothing, Nothing, key.GetValue(name))
        End Using
    End Function

    <Fact>
    Public Sub StartOpensForm1WithBothImagesAndTheMenu()
        Dim form = MainForm()
        Assert.Equal("Usb Protect", form.Text)
        Assert.NotNull(form.activacionBoton.Image)
        Assert.NotNull(form.desactivacionBoton.Image)
        Assert.Equal({"Revertir", "Informacion"}, form.MenuStrip1.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
    End Sub

    <Theory>
    <InlineData("activacionBoton", 0, "Activación", "ACCESO PERMITIDO.")>
    <InlineData("desactivacionBoton", 1, "Desactivación", "ACCESO BLOQUEADO.")>
    Public Sub ImageWritesTheTenValuesAndShowsThem(ByVal image As String, ByVal value As Integer, ByVal caption As String, ByVal title As String)
        Dim form = MainForm()
        ' Controls looks the image up by its Name, so it must be a direct child of the form.
        Dim box = BoxShownBy(Sub() Raise(form.Controls(image), "OnClick"))
        Assert.Equal(caption, box(0))
        Assert.StartsWith(title, box(1))
        ' Ten lines, one for each value in PolicyValues; for desactivacionBoton each of them ends
        ' in " = 1".
        Assert.Equal(10, LinesEndingIn(box(1), " = " & value))
        Assert.All(PolicyValues(), Sub(v) Assert.Equal(value, v))
    End Sub

    <Fact>
    Public Sub RevertDeletesTheValuesAndIsHarmlessWithNothingSet()
        Dim form = MainForm()
        ' Blocking first gives the first revert values to delete, while the second pass of the
        ' loop reverts with nothing set.
        BoxShownBy(Sub() Raise(form.desactivacionBoton, "OnClick"))
        For i = 1 To 2
            Dim box = BoxShownBy(Sub() form.RevertirToolStripMenuItem.PerformClick())
            Assert.Equal("Revertir", box(0))
            Assert.StartsWith("VALORES REVERTIDOS.", box(1))
            Assert.Equal(10, LinesEndingIn(box(1), " = (no existe)"))
            Assert.All(PolicyValues(), Sub(v) Assert.Null(v))
        Next
    End Sub

    <Fact>
    Public Sub AFailingWriteShowsTheErrorAndStopsTheWritesAfterIt()
        ' A file standing where the USB key's folder belongs makes that key's writes fail.
        Registry.LocalMachine.CreateSubKey(BASE).Close()
        ' The path is built from the key name, lower-cased and with forward slashes, under the
        ' LocalMachine folder of MONO_REGISTRY_PATH.
        Dim blocker = IO.Path.Combine(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"), "LocalMachine",
                                      (BASE & USB).ToLowerInvariant().Replace("\", "/"))
        IO.File.WriteAllText(blocker, "")
        Try
            Dim box = BoxShownBy(Sub() Raise(MainForm().activacionBoton, "OnClick"))
            Assert.Equal("Activación", box(0))
            Assert.StartsWith("Error: ", box(1))
            ' Deny_All is written before the USB values and keeps its 0, while the WPD value after
            ' the failing write never appears.
            Assert.Equal(0, Read(Registry.LocalMachine, BASE, "Deny_All"))
            Assert.Null(Read(Registry.LocalMachine, BASE & WPD, "Deny_Read"))
        Finally
            ' Removing the file lets the next test's constructor delete the whole tree.
            IO.File.Delete(blocker)
        End Try
    End Sub

    <Fact>
    Public Sub InformacionShowsWhoMadeIt()
        Dim box = BoxShownBy(Sub() MainForm().InformacionToolStripMenuItem.PerformClick())
        Assert.Equal("Información", box(0))
        Assert.StartsWith("Creado y desarrollado por Equipo Ejemplo", box(1))
    End Sub

    <Fact>
    Public Sub HoveringEachImageSetsItsTooltip()
        Dim form = MainForm()
        ' Each hover handler sets its own tooltip, which GetToolTip then reads back.
        Raise(form.activacionBoton, "OnMouseHover")
        Raise(form.desactivacionBoton, "OnMouseHover")
        Assert.Equal("Permite el acceso a almacenamiento removible (USB/WPD).", form.ToolTip1.GetToolTip(form.activacionBoton))
        Assert.Equal("Bloquea lectura/escritura en dispositivos removibles.", form.ToolTip1.GetToolTip(form.desactivacionBoton))
    End Sub
End Class
