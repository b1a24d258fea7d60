' Moves data between the ASP.NET controls of a page and key-value tables, and switches those
' controls between editable and read-only. Every public method first calls ReadTopContent, which
' walks the control tree and fills a Hashtable that maps each visible control's ID to the control.
' The method then loops over that table and picks a branch by comparing the control's runtime
' class name with a name from the private ControlType enum. The get and set methods only touch
' controls whose ID has a "D" at index 4, and they map each such control to a column whose name is
' the ID from index 6 onward. Results come back in a Hashtable whose "UIStatic" entry is True on
' success and False when a branch threw.
Namespace Common
    ''' <summary>
    ''' Holds only Shared members and keeps no state between calls: each call builds its own control
    ''' map and result table, so calls can be made in any order and repeated on the same page.
    ''' </summary>
    Public Class UIFactory

        ''' <summary>
        ''' Makes the supported controls under page non-editable: picker calendars, toolbar text
        ''' boxes, web editors and drop-down lists through Enabled = False, and the other input
        ''' kinds through ReadOnly = True. It returns a Hashtable whose only entry is "UIStatic".
        ''' That entry is True when every collected control was handled, and False as soon as one
        ''' branch throws.
        ''' </summary>
        Public Shared Function UIFactory_ReadOnly(ByVal page As System.Web.UI.Control) As System.Collections.Hashtable
            ' The result table, returned on both the success path and the failure path; callers
            ' read its "UIStatic" entry to learn the outcome.
            Dim mainHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            mainHashtable.Add("UIStatic", True)
            Dim newHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            ' This call sits outside any Try, so a duplicate ID among the controls ReadTopContent
            ' adds without a check reaches the caller as an exception instead of a "UIStatic" of
            ' False.
            ReadTopContent(page, newHashtable)
            Dim key As Object
            Dim controlType As String
            ' Hashtable enumeration order is unspecified, so when one control fails, which of the
            ' others were already changed is not predictable.
            For Each key In newHashtable.Keys
                ' Matching is by the exact runtime class name. A subclass with its own name
                ' matches no branch and is left alone, and a class in another namespace that
                ' shares a listed name, such as the framework's own Calendar, enters the branch
                ' and fails the cast, which ends the method with "UIStatic" False.
                controlType = newHashtable(key).GetType().Name
                Try
                    ' Only calendars whose ControlType renders as "Picker" are changed; a calendar
                    ' of any other mode is skipped and stays as it is.
                    If controlType = UIFactory.ControlType.Calendar.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.Calendar).ControlType.ToString = "Picker" Then
                            CType(newHashtable(key), MimeVex.Web.UI.Calendar).Enabled = False
                        End If
                    End If
                    If controlType = UIFactory.ControlType.CurrencyBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ReadOnly = True
                    End If
                    If controlType = UIFactory.ControlType.NumberBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ReadOnly = True
                    End If
                    If controlType = UIFactory.ControlType.PercentBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ReadOnly = True
                    End If
                    If controlType = UIFactory.ControlType.ToolbarTextBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).Enabled = False
                    End If
                    If controlType = UIFactory.ControlType.WebEditor.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).Enabled = False
                    End If
                    If controlType = UIFactory.ControlType.MultiColumnComboBox.ToString Then
                        ' This combo box is made read-only through its inner TextBox, so the
                        ' control itself stays enabled and only typing into the text part is
                        ' blocked.
                        CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).TextBox.ReadOnly = True
                    End If
                    If controlType = UIFactory.ControlType.MaskedTextBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ReadOnly = True
                    End If
                    If controlType = UIFactory.ControlType.DropDownList.ToString Then
                        ' A DropDownList has no ReadOnly property, so it is disabled instead. A
                        ' disabled list's selection is not posted back by the browser, so the
                        ' selection then comes only from view state.
                        CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).Enabled = False
                    End If
                    If controlType = UIFactory.ControlType.TextBox.ToString Then
                        CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ReadOnly = True
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputText.ToString Then
                    End If
                    If controlType = UIFactory.ControlType.HtmlTextArea.ToString Then
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputHidden.ToString Then
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputFile.ToString Then
                    End If
                    If controlType = UIFactory.ControlType.HtmlSelect.ToString Then
                    End If
                Catch ex As Exception
                    ' The method returns on the first failure, so controls later in the
                    ' enumeration keep their previous state while the ones already handled stay
                    ' changed.
                    mainHashtable("UIStatic") = False
                    Return mainHashtable
                End Try
            Next
            Return mainHashtable
        End Function
        ''' <summary>
        ''' The mirror of UIFactory_ReadOnly: the same control kinds take the opposite values,
        ''' Enabled = True or ReadOnly = False. Calling the two in turn switches a form between view
        ''' and edit mode. It returns the same one-entry "UIStatic" table, and failures are handled
        ''' the same way.
        ''' </summary>
        Public Shared Function UIFactory_NotReadOnly(ByVal page As System.Web.UI.Control) As System.Collections.Hashtable
            Dim mainHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            mainHashtable.Add("UIStatic", True)
            Dim newHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            ReadTopContent(page, newHashtable)
            Dim key As Object
            Dim controlType As String
            For Each key In newHashtable.Keys
                controlType = newHashtable(key).GetType().Name
                Try

                    If controlType = UIFactory.ControlType.Calendar.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.Calendar).ControlType.ToString = "Picker" Then
                            ' Non-picker calendars are skipped here as well, so a calendar that
                            ' UIFactory_ReadOnly never disabled is never enabled here.
                            CType(newHashtable(key), MimeVex.Web.UI.Calendar).Enabled = True
                        End If
                    End If
                    If controlType = UIFactory.ControlType.CurrencyBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ReadOnly = False
                    End If
                    If controlType = UIFactory.ControlType.NumberBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ReadOnly = False
                    End If
                    If controlType = UIFactory.ControlType.PercentBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ReadOnly = False
                    End If
                    If controlType = UIFactory.ControlType.ToolbarTextBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).Enabled = True
                    End If
                    If controlType = UIFactory.ControlType.WebEditor.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).Enabled = True
                    End If
                    If controlType = UIFactory.ControlType.MultiColumnComboBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).TextBox.ReadOnly = False
                    End If
                    If controlType = UIFactory.ControlType.MaskedTextBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ReadOnly = False
                    End If
                    If controlType = UIFactory.ControlType.DropDownList.ToString Then
                        CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).Enabled = True
                    End If
                    If controlType = UIFactory.ControlType.TextBox.ToString Then
                        ' ReadOnly = False is also applied to the inner TextBox that a
                        ' MaskedTextBox exposes under the author's ID, because ReadTopContent
                        ' collects that inner box as a control of its own.
                        CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ReadOnly = False

                    End If
                    If controlType = UIFactory.ControlType.HtmlInputText.ToString Then
                    End If
                    If controlType = UIFactory.ControlType.HtmlTextArea.ToString Then
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputHidden.ToString Then
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputFile.ToString Then
                    End If
                    If controlType = UIFactory.ControlType.HtmlSelect.ToString Then
                    End If
                Catch ex As Exception
                    ' As in UIFactory_ReadOnly, the first exception stops the loop, and the result
                    ' reports only that a failure happened, not which control caused it.
                    mainHashtable("UIStatic") = False
                    Return mainHashtable
                End Try
            Next
            Return mainHashtable
        End Function
        ''' <summary>
        ''' Resets the supported controls to empty values: text-like controls get an empty string,
        ''' the three numeric boxes get Amount = 0, and picker calendars get the current date and
        ''' time rather than no date. There is no branch for DropDownList or HtmlSelect, so lists
        ''' keep their selection, and enabled or read-only state is left unchanged.
        ''' </summary>
        Public Shared Function UIFactory_Clear(ByVal page As System.Web.UI.Control) As System.Collections.Hashtable

            Dim mainHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            mainHashtable.Add("UIStatic", True)

            Dim newHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            ReadTopContent(page, newHashtable)
            Dim key As Object
            Dim controlType As String

            For Each key In newHashtable.Keys
                controlType = newHashtable(key).GetType().Name
                Try
                    If controlType = UIFactory.ControlType.Calendar.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.Calendar).ControlType.ToString = "Picker" Then
                            ' The While True with an immediate Exit While runs its body exactly
                            ' once, so it behaves like a plain block; the same wrapper appears in
                            ' the three numeric branches below.
                            While True
                                ' DateTime.Now carries the time of day as well as the date, so
                                ' after a clear a later UIFactory_Get returns the moment of
                                ' clearing, for example the current date at 14:32, and never an
                                ' empty date.
                                CType(newHashtable(key), MimeVex.Web.UI.Calendar).SelectedDate = System.DateTime.Now()
                                Exit While
                            End While
                        End If
                    End If
                    If controlType = UIFactory.ControlType.CurrencyBox.ToString Then
                        While True
                            ' Zero is written as the integer literal 0 and converted to the Amount
                            ' property's type by the usual VB widening.
                            CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).Amount = 0
                            Exit While
                        End While
                    End If
                    If controlType = UIFactory.ControlType.NumberBox.ToString Then
                        While True
                            CType(newHashtable(key), MimeVex.Web.UI.NumberBox).Amount = 0
                            Exit While
                        End While
                    End If
                    If controlType = UIFactory.ControlType.PercentBox.ToString Then
                        While True
                            CType(newHashtable(key), MimeVex.Web.UI.PercentBox).Amount = 0
                            Exit While
                        End While
                    End If
                    If controlType = UIFactory.ControlType.ToolbarTextBox.ToString Then
                        ' The toolbar text box is cleared through Text, the web editor below
                        ' through Content and the combo box through its inner TextBox, the same
                        ' properties that UIFactory_Get reads, so a clear followed by a get
                        ' returns empty strings for them.
                        CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).Text = ""
                    End If
                    If controlType = UIFactory.ControlType.WebEditor.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).Content = ""
                    End If
                    If controlType = UIFactory.ControlType.MultiColumnComboBox.ToString Then
                        CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).TextBox.Text = ""
                    End If
                    If controlType = UIFactory.ControlType.MaskedTextBox.ToString Then
                        ' The MaskedTextBox is cleared through its own Text property. When its
                        ' inner text box is also collected under the author's ID, the TextBox
                        ' branch clears that inner box as well.
                        CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).Text = ""
                    End If
                    If controlType = UIFactory.ControlType.TextBox.ToString Then
                        CType(newHashtable(key), System.Web.UI.WebControls.TextBox).Text = ""
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputText.ToString Then
                        ' HTML server controls expose their content through Value rather than
                        ' Text, so the three HTML branches reset Value.
                        CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).Value = ""
                    End If
                    If controlType = UIFactory.ControlType.HtmlTextArea.ToString Then
                        CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).Value = ""
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputHidden.ToString Then
                        CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).Value = ""
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputFile.ToString Then
                        ' A file input's Value cannot be set (it throws) and is never sent back to
                        ' the browser, so there is nothing to clear.
                    End If
                Catch ex As Exception
                    ' Returns at once, as the other mode-switching methods do; controls not yet
                    ' reached keep their old values.
                    mainHashtable("UIStatic") = False
                    Return mainHashtable
                End Try
            Next
            Return mainHashtable
        End Function
        ''' <summary>
        ''' Reads the current values from the page into a Hashtable keyed by column name, for saving
        ''' or further processing. Only controls whose ID is longer than 6 characters and has "D" or
        ''' "d" at index 4 take part, and the column name is the ID from index 6. For example, ID
        ''' "tbx_D_Amount" becomes column "Amount". The result also always holds "UIStatic" and
        ''' "errMsg", so no control may map to a column with either of those names.
        ''' </summary>
        Public Shared Function UIFactory_Get(ByVal page As System.Web.UI.Control) As System.Collections.Hashtable

            Dim mainHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            mainHashtable.Add("UIStatic", True)
            ' Starts empty and is filled only in the Catch below. Each later failure overwrites
            ' it, so it describes only the last failing control.
            mainHashtable.Add("errMsg", "")

            Dim newHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            ReadTopContent(page, newHashtable)
            Dim key As Object
            Dim controlType As String
            ' Declared outside the loop so that the Catch block can still put the column name of
            ' the failing control into its message.
            Dim columnName As String = ""
            Dim value As Object = ""
            For Each key In newHashtable.Keys
                controlType = newHashtable(key).GetType().Name
                ' Reset on every pass, so a failure in a control that never got as far as
                ' computing a column name reports an empty column name instead of the previous
                ' control's.
                columnName = ""
                value = ""
                Try
                    If controlType = UIFactory.ControlType.Calendar.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.Calendar).ControlType.ToString = "Picker" Then
                            ' The naming rule in full: the ID must be longer than 6 characters,
                            ' its fifth character must be "D" in either case, and the first six
                            ' characters are dropped. An ID of exactly six characters such as
                            ' "tbx_D_" is skipped, because the column name would be empty.
                            If CType(newHashtable(key), MimeVex.Web.UI.Calendar).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.Calendar).ID.Substring(4, 1).ToUpper = "D" Then
                                columnName = CType(newHashtable(key), MimeVex.Web.UI.Calendar).ID.Substring(6)
                                ' The selected date is stored as a DateTime value, not a formatted
                                ' string, so the caller can bind it to a date column directly.
                                value = CType(newHashtable(key), MimeVex.Web.UI.Calendar).SelectedDate
                                ' Hashtable.Add throws ArgumentException when the key already
                                ' exists. Two controls whose IDs differ only in their first six
                                ' characters, such as "txt_D_Name" and "lbl_D_Name", therefore
                                ' collide, and the Catch reports it.
                                mainHashtable.Add(columnName, value)
                            End If
                        End If
                    End If
                    If controlType = UIFactory.ControlType.CurrencyBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ID.Substring(6)
                            ' Amount is stored as the box's own numeric value, not its displayed
                            ' text, so currency symbols and grouping characters never reach the
                            ' result.
                            value = CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).Amount
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.NumberBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ID.Substring(6)
                            value = CType(newHashtable(key), MimeVex.Web.UI.NumberBox).Amount
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.PercentBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ID.Substring(6)
                            value = CType(newHashtable(key), MimeVex.Web.UI.PercentBox).Amount
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.ToolbarTextBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).ID.Substring(6)
                            value = CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).Text
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.WebEditor.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).ID.Substring(6)
                            value = CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).Content
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.MultiColumnComboBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).ID.Substring(6)
                            ' The combo box value is the text typed or shown in its inner TextBox,
                            ' so the column receives display text rather than any key behind the
                            ' chosen row.
                            value = CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).TextBox.Text
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.MaskedTextBox.ToString Then
                        ' Once the box has built its children it is keyed by its ID plus
                        ' "_Control", and its inner text box, which keeps the page author's ID, is
                        ' collected and read by the TextBox branch. So this branch reads the box
                        ' only while its key is still the author's ID, which ClientID gives then.
                        If key.ToString = CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID AndAlso CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID.Substring(6)
                            value = CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).Text
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.DropDownList.ToString Then
                        If CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).ID.Substring(6)
                            ' With no items, SelectedValue would give an empty string, so the
                            ' integer 0 is stored instead. With items, the stored value is the
                            ' selected item's Value string, so callers get a String in one case
                            ' and an Integer in the other.
                            If CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).Items.Count <> 0 Then
                                value = CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).SelectedValue
                            Else
                                value = 0
                            End If
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.TextBox.ToString Then
                        If CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ID.Substring(6)
                            ' This branch also reads the inner text box of a MaskedTextBox,
                            ' because that inner box keeps the author's ID and so passes the same
                            ' prefix test.
                            value = CType(newHashtable(key), System.Web.UI.WebControls.TextBox).Text
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputText.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).ID.Substring(6)
                            ' For HTML controls, Value holds whatever the browser posted, so no
                            ' type conversion happens and the column always receives a String.
                            value = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).Value
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.HtmlTextArea.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).ID.Substring(6)
                            value = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).Value
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputHidden.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).ID.Substring(6)
                            value = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).Value
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.HtmlInputFile.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputFile).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputFile).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputFile).ID.Substring(6)
                            ' For a file input, Value is only the file name string the browser
                            ' posted; the uploaded content is not read here.
                            value = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputFile).Value
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                    If controlType = UIFactory.ControlType.HtmlSelect.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).ID.Substring(4, 1).ToUpper = "D" Then
                            columnName = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).ID.Substring(6)
                            ' Mirrors the DropDownList case: an empty select yields the integer 0,
                            ' and otherwise the select's Value string is stored.
                            If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).Items.Count <> 0 Then
                                value = CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).Value
                            Else
                                value = 0
                            End If
                            mainHashtable.Add(columnName, value)
                        End If
                    End If
                Catch ex As Exception
                    ' Unlike the mode-switching methods, Get does not return here: the loop goes
                    ' on to the next control, so one duplicate only drops the failing entry while
                    ' the rest are still collected.
                    mainHashtable("UIStatic") = False
                    ' The message joins the exception text, an HTML line break and a Chinese
                    ' sentence. The sentence says that the control of the given type and key
                    ' clashes with another control on column name columnName in the factory's
                    ' table, and asks the reader to check whether the IDs match once their first
                    ' six characters are removed.
                    mainHashtable("errMsg") = ex.Message & "<br>" & "类型为" & controlType & "的控件" & key & "与其他控件重复key:" & columnName.ToString() & "在页面工厂的HashTable表中,请检查控件ID排除前6位之后是否相同."
                End Try
            Next
            ' Success is signalled only by "UIStatic" staying True. Callers should check it before
            ' using the column entries, because after a failure some columns may be missing.
            Return mainHashtable
        End Function
        ''' <summary>
        ''' Writes the first row of inTable into the page's controls, matching each column caption
        ''' to a control's column name under the same ID rule as UIFactory_Get. On success it
        ''' returns the control map itself with a "UIStatic" entry of True added; on a failure
        ''' inside the loop it returns a table with only "UIStatic" False and "errMsg". This
        ''' overload also covers Label and LinkButton, which the other methods do not touch.
        ''' </summary>
        Public Shared Function UIFactory_Set(ByVal page As System.Web.UI.Control, ByVal inTable As System.Data.DataTable) As System.Collections.Hashtable


            ' Column values are keyed by Caption, not ColumnName. In ADO.NET a Caption that was
            ' never set returns the ColumnName, so most tables behave as if keyed by name. A
            ' caption that was set to display text breaks the match with the control IDs.
            Dim inHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            ' Only row 0 is copied. Any further rows are ignored, and the two-argument overload
            ' below is the way to pick another row.
            If inTable.Rows.Count > 0 Then
                Dim rowItemArr() As Object = inTable.Rows(0).ItemArray
                Dim p As Integer
                For p = 0 To rowItemArr.Length - 1
                    ' A table with two columns of the same caption makes this Add throw, and that
                    ' exception is not caught, so it reaches the caller.
                    inHashtable.Add(inTable.Columns(p).Caption, rowItemArr(p))
                Next
            Else
                ' An empty table returns a new, empty Hashtable. It has no "UIStatic" key, so
                ' indexing it for that key gives Nothing rather than True or False.
                Return inHashtable
            End If

            Dim mainHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            mainHashtable.Add("UIStatic", True)
            mainHashtable.Add("errMsg", "")

            Dim newHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            ' Only this overload wraps ReadTopContent in a Try, so a duplicate control ID comes
            ' back as "UIStatic" False with a message instead of an exception.
            Try
                ReadTopContent(page, newHashtable)
            Catch ex As Exception
                mainHashtable("UIStatic") = False
                ' The appended Chinese text is a general notice that the UI factory failed and
                ' that the data should be checked; the same text is used in the Catch blocks
                ' further down.
                mainHashtable("errMsg") = ex.Message & "<br>" & "UI工厂错误!请校验数据的正确性!"
                Return mainHashtable
            End Try
            Dim key As Object
            Dim controlType As String
            ' Each collected control is visited once, and at most one branch of the ElseIf chain
            ' runs for it.
            For Each key In newHashtable.Keys()
                controlType = newHashtable(key).GetType().Name
                Try
                    ' An ElseIf chain, unlike the separate If blocks of the other methods, stops
                    ' comparing names after the first match.
                    If controlType = UIFactory.ControlType.Calendar.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.Calendar).ControlType.ToString = "Picker" Then
                            If CType(newHashtable(key), MimeVex.Web.UI.Calendar).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.Calendar).ID.Substring(4, 1).ToUpper = "D" Then
                                ' The row's entries are scanned one by one instead of being looked
                                ' up by key, so a control is written only when a caption equals
                                ' its column name exactly.
                                For Each h As Object In inHashtable.Keys
                                    ' String.Equals here is ordinal and case-sensitive, so caption
                                    ' "amount" does not fill control "tbx_D_Amount". Null and
                                    ' DBNull values are skipped, so a control whose column is NULL
                                    ' in the row keeps whatever value it already had.
                                    If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.Calendar).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                        ' Convert.ToDateTime accepts a DateTime or a parseable
                                        ' string. Any other value throws, for example the string
                                        ' "n/a", and that failure ends the whole method with
                                        ' "UIStatic" False.
                                        CType(newHashtable(key), MimeVex.Web.UI.Calendar).SelectedDate = Convert.ToDateTime(inHashtable(h))
                                    End If
                                Next
                            End If
                        End If
                    ElseIf controlType = UIFactory.ControlType.CurrencyBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    ' Convert.ToDecimal accepts numbers and numeric strings. A
                                    ' non-numeric string throws FormatException and stops the
                                    ' whole method, including for controls not yet visited.
                                    CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).Amount = Convert.ToDecimal(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.NumberBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.NumberBox).Amount = Convert.ToDecimal(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.PercentBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.PercentBox).Amount = Convert.ToDecimal(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.ToolbarTextBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.WebEditor.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).Content = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.MultiColumnComboBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).TextBox.Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.MaskedTextBox.ToString Then
                        ' MaskedTextBox is tested and named through ClientID rather than ID, so
                        ' the index-4 "D" test and the column name both come from ClientID. The
                        ' box is written through its own Text property, while the TextBox branch
                        ' separately fills the inner box that holds the author's ID.
                        If CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.DropDownList.ToString Then
                        If CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                ' The Items.Count test avoids assigning to an empty list. For a
                                ' list with items, a value that matches no item makes
                                ' SelectedValue throw ArgumentOutOfRangeException, which ends the
                                ' method through the Catch.
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value AndAlso CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).Items.Count <> 0 Then
                                    CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).SelectedValue = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.TextBox.ToString Then
                        If CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.WebControls.TextBox).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.LinkButton.ToString Then
                        ' LinkButton and Label are filled only by the two UIFactory_Set overloads.
                        ' They are display controls, so Get does not read them back and Clear does
                        ' not reset them.
                        If CType(newHashtable(key), System.Web.UI.WebControls.LinkButton).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.LinkButton).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.WebControls.LinkButton).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.WebControls.LinkButton).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.Label.ToString Then
                        If CType(newHashtable(key), System.Web.UI.WebControls.Label).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.Label).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.WebControls.Label).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.WebControls.Label).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.HtmlInputText.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).Value = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.HtmlTextArea.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).Value = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.HtmlInputHidden.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).Value = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.HtmlSelect.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                ' As with DropDownList, an empty select is left alone; otherwise
                                ' Value is assigned the row value converted to a string.
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).Items.Count <> 0 Then
                                    CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).Value = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    End If

                Catch ex As Exception
                    ' Returns mainHashtable instead of the control map. A caller must therefore
                    ' check "UIStatic" before treating the result as the control map, and controls
                    ' set before the failure keep their new values.
                    mainHashtable("UIStatic") = False
                    mainHashtable("errMsg") = ex.Message & "<br>" & "UI工厂错误!请校验数据的正确性!"
                    Return mainHashtable
                End Try
            Next
            ' Adds the success flag to the control map so that the result carries it too. If a
            ' collected control's ID were itself "UIStatic", this Add would throw.
            newHashtable.Add("UIStatic", mainHashtable("UIStatic"))
            ' On success the caller gets every collected control keyed by ID, plus "UIStatic".
            ' That is a different shape from the failure result, and there is no "errMsg" entry.
            Return newHashtable
        End Function
        ''' <summary>
        ''' Same as the two-argument UIFactory_Set, except that the row is chosen by the zero-based
        ''' index rows. It returns the same result shapes, and the same rules apply to captions,
        ''' null values and conversions.
        ''' </summary>
        Public Shared Function UIFactory_Set(ByVal page As System.Web.UI.Control, ByVal inTable As System.Data.DataTable, ByVal rows As Integer) As System.Collections.Hashtable

            Dim inHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            If inTable.Rows.Count > 0 Then
                ' The only check is that the table has at least one row. An index of Count or
                ' more, or a negative one, makes Rows(rows) throw outside any Try, so the
                ' exception reaches the caller.
                Dim rowItemArr() As Object = inTable.Rows(rows).ItemArray
                Dim p As Integer
                For p = 0 To rowItemArr.Length - 1
                    inHashtable.Add(inTable.Columns(p).Caption, rowItemArr(p))
                Next
            Else
                Return inHashtable
            End If

            Dim mainHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            mainHashtable.Add("UIStatic", True)
            mainHashtable.Add("errMsg", "")

            Dim newHashtable As System.Collections.Hashtable = New System.Collections.Hashtable
            ' Unlike the other overload, this call is not wrapped, so a duplicate control ID
            ' reaches the caller as an exception rather than as "UIStatic" False.
            ReadTopContent(page, newHashtable)
            Dim key As Object
            Dim controlType As String
            ' From here the loop matches the two-argument overload branch for branch, with the
            ' same ID rule, ElseIf chain, caption scan and conversions.
            For Each key In newHashtable.Keys()
                controlType = newHashtable(key).GetType().Name
                Try
                    If controlType = UIFactory.ControlType.Calendar.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.Calendar).ControlType.ToString = "Picker" Then
                            If CType(newHashtable(key), MimeVex.Web.UI.Calendar).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.Calendar).ID.Substring(4, 1).ToUpper = "D" Then
                                For Each h As Object In inHashtable.Keys
                                    If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.Calendar).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                        ' A non-null value that cannot convert to DateTime throws
                                        ' here and ends the method with "UIStatic" False and
                                        ' errMsg set.
                                        CType(newHashtable(key), MimeVex.Web.UI.Calendar).SelectedDate = Convert.ToDateTime(inHashtable(h))
                                    End If
                                Next
                            End If
                        End If
                    ElseIf controlType = UIFactory.ControlType.CurrencyBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    ' The numeric boxes take Convert.ToDecimal of the cell, so
                                    ' integer, double and numeric-string cells all work, while a
                                    ' non-numeric string throws.
                                    CType(newHashtable(key), MimeVex.Web.UI.CurrencyBox).Amount = Convert.ToDecimal(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.NumberBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.NumberBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.NumberBox).Amount = Convert.ToDecimal(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.PercentBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.PercentBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.PercentBox).Amount = Convert.ToDecimal(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.ToolbarTextBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.Toolbar.ToolbarTextBox).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.WebEditor.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.VB.WebEditor).Content = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.MultiColumnComboBox.ToString Then
                        If CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).ID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.VB.MultiColumnComboBox).TextBox.Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.MaskedTextBox.ToString Then
                        ' The MaskedTextBox again uses ClientID for the prefix test and the column
                        ' name, matching the two-argument overload.
                        If CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID.Length > 6 AndAlso CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).ClientID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), MimeVex.Web.UI.MaskedTextBox).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.DropDownList.ToString Then
                        If CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                ' An empty list is left untouched, while a value that no item
                                ' carries throws, and the Catch below turns that into "UIStatic"
                                ' False.
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value AndAlso CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).Items.Count <> 0 Then
                                    CType(newHashtable(key), System.Web.UI.WebControls.DropDownList).SelectedValue = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.TextBox.ToString Then
                        If CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.WebControls.TextBox).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.WebControls.TextBox).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.LinkButton.ToString Then
                        If CType(newHashtable(key), System.Web.UI.WebControls.LinkButton).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.LinkButton).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.WebControls.LinkButton).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    ' Label and LinkButton receive the cell value as Text, which
                                    ' makes the row visible on read-only display controls.
                                    CType(newHashtable(key), System.Web.UI.WebControls.LinkButton).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.Label.ToString Then
                        If CType(newHashtable(key), System.Web.UI.WebControls.Label).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.WebControls.Label).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.WebControls.Label).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.WebControls.Label).Text = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.HtmlInputText.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputText).Value = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.HtmlTextArea.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlTextArea).Value = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.HtmlInputHidden.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value Then
                                    CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlInputHidden).Value = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    ElseIf controlType = UIFactory.ControlType.HtmlSelect.ToString Then
                        If CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).ID.Length > 6 AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).ID.Substring(4, 1).ToUpper = "D" Then
                            For Each h As Object In inHashtable.Keys
                                ' The select is written only when it has items, as in the
                                ' two-argument overload.
                                If h.ToString.Equals(CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).ID.Substring(6)) AndAlso inHashtable(h) IsNot Nothing AndAlso inHashtable(h) IsNot DBNull.Value AndAlso CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).Items.Count <> 0 Then
                                    CType(newHashtable(key), System.Web.UI.HtmlControls.HtmlSelect).Value = Convert.ToString(inHashtable(h))
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ' The failure result has only "UIStatic" and "errMsg". Controls set before the
                    ' exception keep their new values.
                    mainHashtable("UIStatic") = False
                    mainHashtable("errMsg") = ex.Message & "<br>" & "UI工厂错误!请校验数据的正确性!"
                    Return mainHashtable
                End Try
            Next
            ' On success the flag is added to the control map and the map is returned, the same
            ' shape as the other overload.
            newHashtable.Add("UIStatic", mainHashtable("UIStatic"))
            Return newHashtable
        End Function

        ''' <summary>
        ''' Collects the named, visible controls under page into table, keyed by ID, and returns the
        ''' same table object it was given. It starts one level down: the direct children of page
        ''' are not added themselves, only their children and, through ReadSubContent, everything
        ''' below those.
        ''' </summary>
        Private Shared Function ReadTopContent(ByVal page As System.Web.UI.Control, ByVal table As System.Collections.Hashtable) As System.Collections.Hashtable
            Dim pageLenght As Integer
            ' The count is read once before the loop, which is correct as long as nothing adds or
            ' removes top-level controls while the walk runs.
            pageLenght = page.Controls.Count
            Dim t As Integer
            Dim subctl As System.Web.UI.Control
            For t = 0 To (pageLenght - 1)
                ' For a page, the direct children are typically literal markup, the form and
                ' similar containers, so starting at their children reaches the form's contents
                ' without adding the form itself.
                For Each subctl In page.Controls(t).Controls
                    ' A control with no ID, or with an empty ID, cannot be keyed and is skipped. A
                    ' control that is not Visible is skipped together with its whole subtree, so
                    ' hidden controls and their children are never read, cleared or set.
                    If Not subctl.ID Is Nothing AndAlso subctl.ID.ToString <> "" AndAlso subctl.Visible = True Then
                        ' At this level there is no duplicate check, so two same-ID controls under
                        ' different top-level containers make Add throw ArgumentException.
                        table.Add(subctl.ID, subctl)
                        If subctl.HasControls() Then
                            ' Recursion goes only into controls that were added, so the subtree of
                            ' an unnamed container is not searched. A named child inside an
                            ' unnamed panel is therefore not found.
                            ReadSubContent(subctl, table)
                        End If
                    End If
                Next
            Next
            ' The table was filled in place, so callers use the argument they passed and ignore
            ' this return value.
            Return table
        End Function
        ''' <summary>
        ''' Recursive helper for ReadTopContent: it adds every named, visible descendant of page to
        ''' table, depth first. When IDs repeat, the first control reached keeps the key and later
        ''' ones are skipped together with their subtrees.
        ''' </summary>
        Private Shared Function ReadSubContent(ByVal page As System.Web.UI.Control, ByVal table As System.Collections.Hashtable) As System.Collections.Hashtable

            For Each control As System.Web.UI.Control In page.Controls
                ' The table(control.ID) Is Nothing test is what stops duplicate IDs inside naming
                ' containers, such as repeated template rows, from throwing. Any such duplicate is
                ' silently dropped instead.
                If Not control.ID Is Nothing AndAlso control.ID.ToString <> "" AndAlso control.Visible = True AndAlso table(control.ID) Is Nothing Then
                    table.Add(control.ID, control)
                    If control.HasControls() Then
                        ' Each level recurses only when the control has children, so the depth of
                        ' the recursion equals the depth of the control tree.
                        ReadSubContent(control, table)
                    End If
                End If
            Next
            Return table
        End Function
        ''' <summary>
        ''' Only the member names matter: each branch compares GetType().Name with a member's
        ''' ToString, so the numeric values and their order are never used. Renaming a member stops
        ''' that branch from ever matching, and a new control kind needs both a member here and a
        ''' branch in each method.
        ''' </summary>
        Private Enum ControlType
            Calendar
            CurrencyBox
            Button
            DropDownList
            ImageButton
            Label
            NumberBox
            PageView
            PercentBox
            TextBox
            ToolbarTextBox
            LinkButton
            WebEditor
            MultiColumnComboBox
            MaskedTextBox
            HtmlInputText
            HtmlTextArea
            HtmlInputHidden
            HtmlInputFile
            HtmlSelect
        End Enum

    End Class
End Namespace
