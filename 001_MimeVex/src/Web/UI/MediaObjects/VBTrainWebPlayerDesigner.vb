#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Web.UI.WebControls
Imports System.Web.UI.Design
Imports System.Windows.Forms
Imports System.Web.UI
Imports System.Web

#End Region

Namespace Web.UI.MediaObjects

    ''' <summary>
    ''' Overrides the default designer for the control
    ''' </summary>
    Friend Class VBTrainWebPlayerDesigner
        Inherits ControlDesigner

#Region " Private Variables "

        ' True if the designer is currently updating the control properties; False otherwise.
        Private IsUpdating As Boolean = False

        ' A collection of the properties exposed by the component managed by the designer 
        ' (used to update the selected component's properties when we set them programmatically).
        Private propColl As PropertyDescriptorCollection

        ' The verb that opens the player editor.
        Private verbId(0) As DesignerVerb

#End Region


        ''' <summary>
        ''' Returns the path of the preview image for the player type
        ''' </summary>
        Private Function CreateImageString(ByVal playerTypeId As WebPlayer.TypeOfPlayer) As String

            Dim AppPath As String = FindApplicationPath()

            Dim PlayerDiagramPath As String

            ' Each player type maps to an image in the control assembly's folder, e.g.
            ' Flash_Player_5 gives that folder plus "flash5.jpg". Any other value falls back to
            ' wmp6.jpg.
            Select Case playerTypeId
                Case WebPlayer.TypeOfPlayer.Automatic
                    PlayerDiagramPath = AppPath & "autoplayer.jpg"
                Case WebPlayer.TypeOfPlayer.Windows_Media_Player_6
                    PlayerDiagramPath = AppPath & "wmp6.jpg"
                Case WebPlayer.TypeOfPlayer.Windows_Media_Player_7or9
                    PlayerDiagramPath = AppPath & "wmp7.jpg"
                Case WebPlayer.TypeOfPlayer.Flash_Player_5
                    PlayerDiagramPath = AppPath & "flash5.jpg"
                Case WebPlayer.TypeOfPlayer.Flash_Player_6_mx
                    PlayerDiagramPath = AppPath & "flash6.jpg"
                Case WebPlayer.TypeOfPlayer.Real_Player_G2_or_Newer
                    PlayerDiagramPath = AppPath & "real.jpg"
                Case WebPlayer.TypeOfPlayer.TextOnly
                    PlayerDiagramPath = AppPath & "textOnly.jpg"
                Case Else
                    PlayerDiagramPath = AppPath & "wmp6.jpg"
            End Select

            Return PlayerDiagramPath

        End Function

        ''' <summary>
        ''' Requires a sited component. Returns the folder of the assembly holding WebPlayer, with
        ''' its trailing backslash, e.g. C:\site\bin\Lib.dll gives C:\site\bin\.
        ''' </summary>
        Private Function FindApplicationPath() As String

            Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly
            'need to get the webplayer assembly

            Dim WebPlayerType As Type = Type.GetType("MimeVex.Web.UI.MediaObjects.WebPlayer")
            ' Type.GetType with a name that is not assembly-qualified searches only the calling
            ' assembly and mscorlib. WebPlayer must live in this assembly for the lookup to
            ' succeed.
            Dim componentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(WebPlayerType)

            'Since you're running in design mode, GetEntryAssembly returns null.

            Dim resolution As System.ComponentModel.Design.ITypeResolutionService
            resolution = CType(Component.Site.GetService(GetType(System.ComponentModel.Design.ITypeResolutionService)), System.ComponentModel.Design.ITypeResolutionService)

            Dim componentAssemblyRef As String = resolution.GetPathOfAssembly(componentAssembly.GetName())

            Dim path As Integer = componentAssemblyRef.LastIndexOf("\")
            ' A path without a backslash is returned unchanged.
            If path > -1 Then
                componentAssemblyRef = componentAssemblyRef.Substring(0, path + 1)
            End If

            Return componentAssemblyRef

        End Function

        ''' <summary>
        ''' Returns an empty string while OnEdit is applying dialog values, so the surface never
        ''' renders a half-updated player. The preview is an img sized to Width and Height in pixels
        ''' and placed by the LEFT and TOP style values.
        ''' </summary>
        Public Overrides Function GetDesignTimeHtml() As String
            Dim strBuildString As String = ""

            If Not IsUpdating Then
                Dim _urlPath As String
                Dim chosenPlayer As WebPlayer = CType(Component, WebPlayer)

                _urlPath = CreateImageString(chosenPlayer.PlayerType)

                'set to size of player
                Dim imageWidth As Integer = CInt(chosenPlayer.Width.Value)
                Dim imageHeight As Integer = CInt(chosenPlayer.Height.Value)

                Dim playerLeftPos As String = chosenPlayer.Style("LEFT")
                Dim playerRightPos As String = chosenPlayer.Style("TOP")

                strBuildString = "<img style='LEFT: " + playerLeftPos + "px; " + _
                "TOP: " + playerRightPos + "px;" + _
                 "width:" + imageWidth.ToString + "px; height:" + imageHeight.ToString + "px' " + _
                "src='" + _urlPath + "'>"

            End If

            Return strBuildString
        End Function


        ''' <summary>
        ''' Handler for the "Edit" verb, to invoke a specialized property element editor.
        ''' </summary>
        Protected Sub OnEdit(ByVal sender As Object, ByVal e As EventArgs)

            Dim chosenPlayer As WebPlayer = CType(Component, WebPlayer)

            ' The dialog starts from the control's current values. Any result other than OK leaves
            ' the control untouched.
            Dim inputForm As WebPlayerDesigner = New WebPlayerDesigner
            With inputForm
                .PlayerType = chosenPlayer.PlayerType
                .PlayerVersion = chosenPlayer.PlayerVersion

                .MediaUrl = chosenPlayer.MediaUrl
                .DisplayText = chosenPlayer.DisplayText
                .DisplayTextMode = chosenPlayer.DisplayTextMode

                ' CInt rounds fractional Unit values to the nearest integer, with halves going to
                ' even, e.g. 100.5 gives 100.
                Dim controlSize As New System.Drawing.Size(CInt(chosenPlayer.Width.Value), CInt(chosenPlayer.Height.Value))
                .PlayerSize = controlSize

                .AutoStart = chosenPlayer.AutoStart
                .WillLoop = chosenPlayer.WillLoop
                .BackgroundColor = chosenPlayer.BackgroundColor


                .HasLogo = chosenPlayer.HasLogo
                .StretchToFit = chosenPlayer.StretchToFit
                .HasMenu = chosenPlayer.HasMenu
                .ShowControls = chosenPlayer.ShowControls
                .ShowDisplayScreen = chosenPlayer.ShowDisplayScreen
                .Volume = chosenPlayer.Volume

            End With

            If (inputForm.ShowDialog() <> DialogResult.OK) Then
                inputForm.Dispose()
                Return
            End If

            ' Reloaded on each edit so UpdateProperty resolves names against the current
            ' component.
            propColl = TypeDescriptor.GetProperties(Component)

            ' This is the same instance as chosenPlayer, so each property is set on the control
            ' itself before its change is reported.
            Dim updatedPlayer As WebPlayer = chosenPlayer
            ' While this is True, GetDesignTimeHtml returns an empty string.
            IsUpdating = True

            With updatedPlayer


                .PlayerType = inputForm.PlayerType
                UpdateProperty("PlayerType", chosenPlayer.PlayerType, .PlayerType)

                .PlayerVersion = inputForm.PlayerVersion
                UpdateProperty("PlayerVersion", chosenPlayer.PlayerVersion, .PlayerVersion)

                .MediaUrl = inputForm.MediaUrl
                UpdateProperty("MediaUrl", chosenPlayer.MediaUrl, .MediaUrl)

                .DisplayText = inputForm.DisplayText
                UpdateProperty("DisplayText", chosenPlayer.DisplayText, .DisplayText)

                .DisplayTextMode = inputForm.DisplayTextMode
                UpdateProperty("DisplayTextMode", chosenPlayer.DisplayTextMode, .DisplayTextMode)

                ' The dialog size is always stored as pixel units.
                .Width = Unit.Pixel(inputForm.PlayerSize.Width)
                UpdateProperty("Width", Unit.Pixel(inputForm.PlayerSize.Width), .Width)

                .Height = Unit.Pixel(inputForm.PlayerSize.Height)
                UpdateProperty("Height", Unit.Pixel(inputForm.PlayerSize.Height), .Height)

                .AutoStart = inputForm.AutoStart
                UpdateProperty("AutoStart", chosenPlayer.AutoStart, .AutoStart)

                .WillLoop = inputForm.WillLoop
                UpdateProperty("WillLoop", chosenPlayer.WillLoop, .WillLoop)

                .BackgroundColor = inputForm.BackgroundColor
                UpdateProperty("BackgroundColor", chosenPlayer.BackgroundColor, .BackgroundColor)

                .HasLogo = inputForm.HasLogo
                UpdateProperty("HasLogo", chosenPlayer.HasLogo, .HasLogo)

                .StretchToFit = inputForm.StretchToFit
                UpdateProperty("StretchToFit", chosenPlayer.StretchToFit, .StretchToFit)

                .HasMenu = inputForm.HasMenu
                UpdateProperty("HasMenu", chosenPlayer.HasMenu, .HasMenu)

                .ShowControls = inputForm.ShowControls
                UpdateProperty("ShowControls", chosenPlayer.ShowControls, .ShowControls)

                .ShowDisplayScreen = inputForm.ShowDisplayScreen
                UpdateProperty("ShowDisplayScreen", chosenPlayer.ShowDisplayScreen, .ShowDisplayScreen)

                IsUpdating = False

                .Volume = inputForm.Volume
                UpdateProperty("Volume", chosenPlayer.Volume, .Volume)

            End With
            inputForm.Dispose()

        End Sub

        ''' <summary>
        ''' Reports a change of a property of the component to the designer.
        ''' </summary>
        Private Sub UpdateProperty(ByVal propName As String, ByVal oldValue As Object, ByVal newValue As Object)
            ' The lookup in propColl ignores case, and OnEdit fills propColl before any call. An
            ' unknown name leaves p as Nothing.
            Dim p As PropertyDescriptor = propColl.Find(propName, True)
            ' You need to raise the ComponentChanged event so that the runtime understands
            ' that a change has occurred in the control's property.
            RaiseComponentChanged(p, Nothing, newValue)

        End Sub
        ''' <summary>
        ''' Allows/disallows user resizing
        ''' </summary>
        Public Overrides ReadOnly Property AllowResize() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Return verb array
        ''' </summary>
        Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection

            Get
                ' Create the instance of the designer verb to add to the control designer's verb
                ' list that context menu items are created from. The Text property of this verb will
                ' be displayed in the context menu, and when it is clicked, the OnEdit method will
                ' be invoked to provide a specialized editor dialog box.
                verbId(0) = New DesignerVerb("&Edit", New EventHandler(AddressOf OnEdit))
                ' Each read creates a new verb in the single-slot array and a new collection that
                ' wraps it.
                Return New DesignerVerbCollection(verbId)
            End Get

        End Property

    End Class

End Namespace
