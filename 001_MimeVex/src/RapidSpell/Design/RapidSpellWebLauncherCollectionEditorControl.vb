' Lets a designer user choose which launcher IDs go into one list, by moving strings between two
' ArrayLists bound to the `availableList` and `usedList` list boxes. Strings can also be typed
' into `manualTextBox`. The host assigns both lists through the properties and then calls
' `rebindLists`. The OK and Cancel handlers set the parent form's `DialogResult` and hide it, so
' the host reads the used list afterwards.
Imports System.Windows.Forms
Namespace RapidSpell.Design
    Partial Friend Class RapidSpellWebLauncherCollectionEditorControl
        ''' <summary>
        ''' Backing list for `availableList`. The property setter swaps this reference without
        ''' rebinding the list box.
        ''' </summary>
        Private m_availableRapidSpellWebLaunchers As ArrayList
        Private m_usedRapidSpellWebLaunchers As ArrayList

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' Both lists start empty, so the buttons work even before the host assigns its own
            ' lists.
            m_availableRapidSpellWebLaunchers = New ArrayList
            m_usedRapidSpellWebLaunchers = New ArrayList
        End Sub
        Private Sub addButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim t As String
            ' When nothing valid is selected, for example after `manualTextBox_Enter` cleared the
            ' selection, the click falls through to the manual-text branch.
            If Not availableList.SelectedItem Is Nothing AndAlso availableList.SelectedIndex >= 0 AndAlso availableList.SelectedIndex < availableList.Items.Count Then
                t = CStr(availableList.SelectedItem)
                UsedRapidSpellWebLaunchers.Add(t)
                ' `ArrayList` raises no change notifications, so the `DataSource` is cleared and
                ' reassigned to make the list box re-read the same list.
                usedList.DataSource = Nothing
                usedList.DataSource = m_usedRapidSpellWebLaunchers

                ' `Remove` deletes only the first equal string, so a duplicate entry stays in the
                ' available list.
                AvailableRapidSpellWebLaunchers.Remove(t)
                availableList.DataSource = Nothing
                availableList.DataSource = AvailableRapidSpellWebLaunchers
                ' Reselecting the first item lets repeated clicks keep moving items; an emptied
                ' list is left with no selection.
                If availableList.Items.Count > 0 Then
                    availableList.SelectedIndex = 0
                End If
            ElseIf Not manualTextBox.Text.Equals("") Then
                'Manually entered text box
                UsedRapidSpellWebLaunchers.Add(manualTextBox.Text)
                ' Typed text is added without any duplicate check, and the box is cleared
                ' afterwards.
                usedList.DataSource = Nothing
                usedList.DataSource = m_usedRapidSpellWebLaunchers
                manualTextBox.Text = ""
            End If
        End Sub
        Private Sub cancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Hiding rather than closing keeps the form and this control in existence, so the
            ' lists can still be read once the dialog returns.
            ParentForm.DialogResult = DialogResult.Cancel
            ParentForm.Hide()
        End Sub
        Private Sub helpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            System.Windows.Forms.MessageBox.Show("Select RapidSpellWebLauncher/RapidSpellWInline Controls from the 'Available Launchers' list and " & _
                "click the '>' button to add them to the 'Launchers To Be Started' list, " & _
                "if your RapidSpellWebLauncher ID is not shown then enter it manually in the text box." & vbCrLf & _
                "The 'Launchers To Be Started' list should contain the ID's of the RapidSpellWebLauncher/RapidSpellWInline " & _
                "controls to start during the spell check.")
        End Sub
        Private Sub manualTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Clearing the selection makes the next `addButton_Click` take the manual-text branch.
            availableList.SelectedIndex = -1
        End Sub
        Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ParentForm.DialogResult = DialogResult.OK
            ParentForm.Hide()
        End Sub
        ''' <summary>
        ''' Must be called after assigning either property, because the setters do not update the
        ''' list boxes.
        ''' </summary>
        Public Sub rebindLists()
            Me.availableList.DataSource = m_availableRapidSpellWebLaunchers
            Me.usedList.DataSource = m_usedRapidSpellWebLaunchers
        End Sub
        Private Sub removeButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim t As String
            If usedList.SelectedItem IsNot Nothing AndAlso usedList.SelectedIndex >= 0 AndAlso usedList.SelectedIndex < usedList.Items.Count Then
                t = CStr(usedList.SelectedItem)
                ' A removed entry is appended to the end of the available list, not put back at
                ' its former position.
                AvailableRapidSpellWebLaunchers.Add(t)
                availableList.DataSource = Nothing
                availableList.DataSource = AvailableRapidSpellWebLaunchers

                UsedRapidSpellWebLaunchers.Remove(t)
                usedList.DataSource = Nothing
                usedList.DataSource = m_usedRapidSpellWebLaunchers

                If usedList.Items.Count > 0 Then
                    usedList.SelectedIndex = 0
                End If
            End If
        End Sub

        ''' <summary>
        ''' Getter and setter expose the same reference the list box is bound to, so outside edits
        ''' show up only after a rebind.
        ''' </summary>
        Public Property AvailableRapidSpellWebLaunchers() As ArrayList
            Get
                Return Me.m_availableRapidSpellWebLaunchers
            End Get
            Set(ByVal Value As ArrayList)
                m_availableRapidSpellWebLaunchers = Value
            End Set
        End Property
        Public Property UsedRapidSpellWebLaunchers() As ArrayList
            Get
                Return Me.m_usedRapidSpellWebLaunchers
            End Get
            Set(ByVal Value As ArrayList)
                m_usedRapidSpellWebLaunchers = Value
            End Set
        End Property
    End Class
End Namespace
