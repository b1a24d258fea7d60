Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System

Namespace RapidSpell.Design

  ''' <summary>
  ''' Modal designer editor for a RapidSpellWebLauncherCollection property. It offers the IDs of
  ''' suitable controls that sit beside the edited RapidSpellWebMultiple, lets the user choose which
  ''' ones to use, and returns a fresh collection built from that choice.
  ''' </summary>
  Friend Class RapidSpellWebLauncherCollectionEditor
    Inherits UITypeEditor

    ''' <summary>
    ''' A new control is created on every EditValue call, so nothing carries over from one editing
    ''' session to the next.
    ''' </summary>
    Dim ui As RapidSpellWebLauncherCollectionEditorControl = Nothing


    ''' <summary>
    ''' Fills the dialog's two lists, shows the dialog modally through the designer's editor
    ''' service, and on OK rebuilds the collection from the used list. For each chosen control it
    ''' also writes the multiple's ID into RSMultipleID, so the two sides stay linked.
    ''' </summary>
    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal sp As IServiceProvider, ByVal value As Object) As Object
      Dim editorService As IWindowsFormsEditorService = DirectCast(sp.GetService(GetType(IWindowsFormsEditorService)), _
                                                                   IWindowsFormsEditorService)
      Dim rswm As RapidSpellWebMultiple = Nothing
      ui = New RapidSpellWebLauncherCollectionEditorControl()
      Dim currentValue As RapidSpellWebLauncherCollection = CType(value, RapidSpellWebLauncherCollection)

      ' When there is no context, rswm stays Nothing, the available list stays empty, and the
      ' RSMultipleID step after OK is skipped.
      If Not (context Is Nothing) Then
        rswm = CType(context.Instance, RapidSpellWebMultiple)
        For Each strID As String In getAvailableRapidSpellWebLaunchers(rswm)
          ui.AvailableRapidSpellWebLaunchers.Add(strID)
        Next
      End If
      Dim i As Integer
      If currentValue IsNot Nothing Then
        ' Each ID that is already in the collection moves from the available list to the used
        ' list, so it appears only once. For example, with available {A,B,C} and current {B}, the
        ' dialog shows available {A,C} and used {B}.
        For i = 0 To currentValue.Count - 1
          ui.UsedRapidSpellWebLaunchers.Add(currentValue(i))
          ui.AvailableRapidSpellWebLaunchers.Remove(currentValue(i))
        Next
      End If

      Dim dlg As New Form
      dlg.Text = "RapidSpellWebLauncher/RapidSpellWInline Controls To Use"
      dlg.Size = ui.Size
      ' add ui to the collection form editor
      dlg.Controls.Add(ui)
      ' Rebinding happens only after both lists are filled and the control is on the form, so the
      ' form shows the final contents.
      ui.rebindLists()

      Dim newCol As New RapidSpellWebLauncherCollection

      Dim c As System.Web.UI.Control

      Dim s As String
      Select Case editorService.ShowDialog(dlg)
        Case DialogResult.OK
          c = Nothing


          ' Every chosen ID goes into the new collection, even when no control with that ID can be
          ' found.
          For Each s In ui.UsedRapidSpellWebLaunchers
            newCol.Add(s)

            Try
              If Not rswm Is Nothing Then
                ' The lookup runs on the multiple's parent. Any exception leaves c as Nothing, so
                ' that ID is added without linking.
                c = rswm.Parent.FindControl(s)
              End If
            Catch
              c = Nothing
            End Try

            Try


              If Not c Is Nothing Then
                ' A launcher or inline control is linked directly. Any other control is treated as
                ' a container, and every launcher nested inside it gets linked.
                If TypeOf c Is RapidSpellWebLauncher OrElse TypeOf c Is RapidSpellWInline Then


                  ' Setting the value through TypeDescriptor goes through the property descriptor,
                  ' so the designer records the change.
                  TypeDescriptor.GetProperties(c).Item("RSMultipleID").SetValue(c, rswm.ID)
                Else
                  Dim objects As ArrayList = RapidSpellWebLauncherCollection.FindAllLaunchers(c)
                  If objects IsNot Nothing Then
                    For Each obj As System.Web.UI.Control In objects
                      TypeDescriptor.GetProperties(obj).Item("RSMultipleID").SetValue(obj, rswm.ID)
                    Next
                  End If
                End If
              End If
            Catch
              ' Failures are swallowed here so that one bad ID does not stop the remaining IDs
              ' from being processed.
              c = Nothing
            End Try
          Next
        ' Cancel or any other result hands back the original value unchanged.
        Case Else
          newCol = CType(value, RapidSpellWebLauncherCollection)
      End Select

      dlg.Dispose()
      Return newCol

    End Function

    ''' <summary>
    ''' Scans only the direct children of the multiple's parent, not deeper levels. It collects the
    ''' non-empty IDs of launchers, inline controls and supported containers. It returns Nothing
    ''' when the parent has no children at all.
    ''' </summary>
    Private Function getAvailableRapidSpellWebLaunchers(ByVal rswm As RapidSpellWebMultiple) As String()
      Dim sibilingsContainer As System.Web.UI.Control = rswm.Parent

      Dim output As String() = Nothing


      Dim launchers As New ArrayList
      If sibilingsContainer.Controls.Count = 0 Then

        Return output
      End If
      For Each ctrl As System.Web.UI.Control In sibilingsContainer.Controls
        If ctrl IsNot Nothing Then
          If TypeOf ctrl Is RapidSpellWebLauncher Then
            If ctrl.ID IsNot Nothing AndAlso Not ctrl.ID.Equals(String.Empty) Then
              launchers.Add(ctrl.ID)
            End If
          End If
          If TypeOf ctrl Is RapidSpellWInline Then
            If ctrl.ID IsNot Nothing AndAlso Not ctrl.ID.Equals(String.Empty) Then
              launchers.Add(ctrl.ID)
            End If

          End If
        End If
        ' This check sits outside the Nothing test, but IsSupportedContainer returns False for
        ' Nothing.
        If RapidSpellWebLauncherCollection.IsSupportedContainer(ctrl) Then
          If ctrl.ID IsNot Nothing AndAlso Not ctrl.ID.Equals(String.Empty) Then
            launchers.Add(ctrl.ID)
          End If

        End If
      Next
      Return CType(launchers.ToArray(GetType(System.String)), String())

    End Function

    ''' <summary>
    ''' Modal style makes the property grid show an ellipsis button that opens EditValue.
    ''' </summary>
    Public Overloads Function GetEditStyle() As UITypeEditorEditStyle
      Return UITypeEditorEditStyle.Modal
    End Function

    Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle

      Return UITypeEditorEditStyle.Modal

    End Function


    ''' <summary>
    ''' No value thumbnail is painted in the property grid.
    ''' </summary>
    Public Overloads Overrides Function GetPaintValueSupported(ByVal context As ITypeDescriptorContext) As Boolean
      Return False
    End Function
  End Class


End Namespace
