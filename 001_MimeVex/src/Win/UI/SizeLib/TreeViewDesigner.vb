Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Windows.Forms

Namespace Win.UI.SizeLib
    ''' <summary>
    ''' SLSizePosComponentDesigner class is used in design time and adding a verb to the SLSizePosComponent component.
    ''' </summary>
    ''' <remarks>
    ''' SLSizePosComponentDesigner Class is used by the SLSizePosComponent
    ''' Component Designer to add a verb (called <b>Clean Stored Form Values</b>)
    ''' under component's right-click context menu at design time.
    ''' </remarks>
    ''' <example>
    ''' The following example demonstrates how to inherit component designer from ComponentDesigner class.
    ''' <code>
    ''' <Designer(GetType(SLSizePosComponentDesigner))> Public Class SLSizePosComponent
    ''' 
    ''' End Class
    ''' </code>
    ''' </example>
    Friend Class SLSizePosComponentDesigner
        Inherits ComponentDesigner

        ''' <summary>
        ''' Deletes files from the stored-values folder under the user's application data.
        ''' Subfolders are not searched.
        ''' </summary>
        Private Sub CleanValuesVerbHandler(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim MypcDocPath As String
                MypcDocPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Draterio!SizePos")
                ' A missing folder is not an error, and the success message still shows.
                If Directory.Exists(MypcDocPath) Then
                    For Each MyFile As String In Directory.GetFiles(MypcDocPath)
                        ' IndexOf matches ".spr" anywhere in the full path, not only at the end,
                        ' so "a.sprx" also matches.
                        If MyFile.IndexOf(".spr") > -1 Then
                            File.Delete(MyFile)
                        End If
                    Next
                End If

                MessageBox.Show("Clean Succeded!", "Success!", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch
                MessageBox.Show( _
                    "An error occured while cleaning the values!", "Error!", _
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Gets the design-time verbs supported by the component that is associated with the designer. 
        ''' </summary>
        ''' <value>The design-time action lists supported by the component associated with the designer.</value>
        Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
            Get
                'Create and return a new collection of verbs
                Dim verbCollection As New DesignerVerbCollection()
                'Here you can create as many verbs as you want
                'just like following...
                verbCollection.Add(New DesignerVerb("Clean Stored Form Values", _
                        New EventHandler(AddressOf CleanValuesVerbHandler)))

                'Returning collection for Designer
                Return verbCollection
            End Get
        End Property

    End Class
End Namespace
