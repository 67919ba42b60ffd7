''' <summary>
''' Start Menu editor: lists the Start menu order (HKCU Software\Microsoft\Shell\StartMenu "Order", a
''' multi-string), moves the chosen entry up or down and saves the order on Done. MRU does the same
''' for the HOME screen's shortcuts.
''' </summary>
Public Class StartM
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These are Protected so a subclass can set its own key and value name in its constructor
    ''' before Load reads them, as MRU does.
    ''' </summary>
    Protected RegKey As String = "Software\Microsoft\Shell\StartMenu"
    Protected RegName As String = "Order"

    ''' <summary>
    ''' The list holds the entries in the exact order Done will save them.
    ''' </summary>
    Friend WithEvents ListBox1 As New ListBox
    Friend WithEvents MainMenu1 As New MainMenu
    Friend WithEvents MenuItem1 As New MenuItem("Done")
    Friend WithEvents MenuItem2 As New MenuItem("Menu")
    Friend WithEvents MenuItem3 As New MenuItem("Move Up")
    Friend WithEvents MenuItem4 As New MenuItem("Move Down")
    Friend WithEvents MenuItem5 As New MenuItem("Cancel")

    ''' <summary>
    ''' Done and Menu are the two top-level items, and Move Up, Move Down and Cancel sit under Menu.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MainMenu1.MenuItems.Add(MenuItem1) : MainMenu1.MenuItems.Add(MenuItem2)
        MenuItem2.MenuItems.AddRange(New MenuItem() {MenuItem3, MenuItem4, MenuItem5})
        ListBox1.Bounds = New System.Drawing.Rectangle(8, 8, 160, 140)
        Controls.Add(ListBox1)
        Menu = MainMenu1
    End Sub

    ''' <summary>
    ''' Reads from HKCU only. A missing key, a missing value, or a value that is not a multi-string
    ''' leaves the list empty.
    ''' </summary>
    Private Sub StartM_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegKey)
        If Not k Is Nothing Then
            Dim v As Object = k.GetValue(RegName)
            If TypeOf v Is String() Then ListBox1.Items.AddRange(v)
            k.Close()
        End If
        ' The first entry is selected only when something loaded, so the move commands start from
        ' the top.
        If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' by is -1 for Move Up and 1 for Move Down. Example with 4 entries: index 3 with by 1 gives 4,
    ''' which is not below Count 4, so nothing moves; index 1 with by -1 moves the entry to index 0.
    ''' </summary>
    Private Sub MoveEntry(ByVal by As Integer)
        Dim i As Integer = ListBox1.SelectedIndex, item As Object
        ' Returns with no change when nothing is selected (-1) or when the move would pass either
        ' end.
        If i < 0 Or i + by < 0 Or i + by >= ListBox1.Items.Count Then Exit Sub
        item = ListBox1.Items(i)
        ' Removing the entry and inserting it at i + by swaps it with its neighbour.
        ListBox1.Items.RemoveAt(i) : ListBox1.Items.Insert(i + by, item)
        ' Reselects the moved entry so repeated presses keep moving the same one.
        ListBox1.SelectedIndex = i + by
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        MoveEntry(-1)
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        MoveEntry(1)
    End Sub

    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        ' Cancel closes without writing, so the stored order is unchanged.
        Close()
    End Sub

    ''' <summary>Done: writes the list back, in its new order, when there was one.</summary>
    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        ' An empty list writes nothing, so a missing or unreadable value is never replaced by an
        ' empty one.
        If ListBox1.Items.Count > 0 Then
            Dim order(ListBox1.Items.Count - 1) As String
            ListBox1.Items.CopyTo(order, 0)
            Dim k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RegKey)
            ' Saved as a multi-string, the only kind Load accepts, so the next load shows the new
            ' order.
            k.SetValue(RegName, order, Microsoft.Win32.RegistryValueKind.MultiString)
            k.Close()
        End If
        Close()
    End Sub

End Class
