Imports System.ComponentModel
Imports System.Drawing
Imports System.Web.UI
Imports MimeVex.Web.UI.BusyBox.ControlUtilities


Namespace Web.UI.BusyBox

    ''' <summary>
    ''' The BusyBoxPanel control that acts 
    ''' as the DOM control to show the BusyBox
    ''' </summary>
    ''' <remarks></remarks>

    <ToolboxBitmap(GetType(WebControls.WebControl), "Ico.BusyBoxPanel.bmp")> _
    <ToolboxData("<{0}:BusyBoxPanel runat=server></{0}:BusyBoxPanel>")> _
    Public Class BusyBoxPanel
        Inherits WebControls.Panel

        ''' <summary>
        ''' Stores the unique ClientID of
        ''' the BusyBox control that this panel 
        ''' will be used to show the BusyBox
        ''' </summary>
        ''' <remarks></remarks>
        Private m_busyBoxToShow As String


        ''' <summary>
        ''' Stores the DOM event to 
        ''' assign to the BusyBoxPanel control, 
        ''' and show the BusyBox
        ''' </summary>
        ''' <remarks></remarks>
        Private m_showEvent As BusyBoxEvent = BusyBoxEvent.onclick

        ''' <summary>
        ''' Renders the BusyBox.ShowFunctionCall() function call
        ''' to the associated ShowEvent of this BusyBoxPanel, e.g
        ''' onclick="BusyBox.Show('ctl00_MainContent_BusyBox1', 'MessageBox')"
        ''' </summary>
        ''' <param name="writer">The writer object</param>
        ''' <remarks></remarks>
        Protected Overrides Sub AddAttributesToRender(ByVal writer As System.Web.UI.HtmlTextWriter)
            ' Base attributes render first, and the show-event attribute is added after them.
            MyBase.AddAttributesToRender(writer)

            ' Context is Nothing in the designer, which skips both the check and the lookup.
            If Me.Context IsNot Nothing Then
                'we only want to perform this check during runtime!
                'otherwise this exception will cause VS. Designer issues
                If Me.BusyBoxToShow.Length = 0 Then
                    'although BusyBoxToShow does not have an empty default value
                    'the user may possibly "interfere" with this during 
                    'design time
                    Throw New BusyBoxDotNetSettingsException("The property BusyBoxToShow of the control '" & _
                                                             Me.ID & "' cannot be empty.")
                Else
                    'At this point, we know that the user has already
                    'set the BusyBoxToShow property to a valid ID string.
                    'However, we need to actually find that control
                    'in the page, and retrieve its ClientID for us to perform
                    'the call to SHOW the control.
                    'AddAttributesToRender() can be called at this point!
                    'However, you will get ClientID = "" if you call
                    'Me.ClientID property at this point. Hence we need to 
                    'find and retrieve the BusyBox object from the page
                    'itself
                    Dim oControl As Control = ControlMethods.FindControl(Me.m_busyBoxToShow, Me.Page.Controls)

                    ' If no control with that ID is found, the panel renders with no event
                    ' attribute and no error.
                    If oControl IsNot Nothing Then
                        ' The attribute name is the enum member name, e.g. onclick. A found
                        ' control that is not a BusyBox makes CType throw InvalidCastException.
                        writer.AddAttribute(Me.m_showEvent.ToString, CType(oControl, BusyBox).ShowFunctionCall)

                    End If

                End If

            End If


        End Sub

        ''' <summary>
        ''' Stores the unique ClientID of
        ''' the BusyBox control that this panel 
        ''' will be used to show the BusyBox
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <TypeConverter(GetType(BusyBoxControlConverter))> _
        Public Property BusyBoxToShow() As String
            Get
                ' Never returns Nothing, so the Length check at render time cannot hit a null.
                If Me.m_busyBoxToShow IsNot Nothing Then
                    Return Me.m_busyBoxToShow
                Else
                    Return String.Empty
                End If
            End Get
            Set(ByVal value As String)
                ' Assigning Nothing or "" reads back as empty and throws at runtime rendering.
                Me.m_busyBoxToShow = value
            End Set
        End Property

        ''' <summary>
        ''' Stores the DOM event to 
        ''' assign to the BusyBoxPanel control, 
        ''' and show the BusyBox
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ShowEvent() As BusyBoxEvent
            Get
                ' Defaults to onclick when never set.
                Return Me.m_showEvent
            End Get
            Set(ByVal value As BusyBoxEvent)
                Me.m_showEvent = value
            End Set
        End Property
    End Class

End Namespace
